' Compresses images into JPEG files no larger than a limit given in kilobytes. R_BatchImageResize
' passes each file in the top level of the source folder to R_SingleImageResize. That method picks
' a starting quality from the source size and, only when the source is over the limit, gets an
' encoded stream from DownscaleImage and writes it out. DownscaleImage encodes with the codec that
' GetEncoderInfo finds, lowering quality and then dimensions until the result fits.
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging

Public Class R_ImageResizer
    Public Shared Sub R_BatchImageResize(pcSourceFolder As String, pcTargetFolder As String, piMaxImageSize As Int64)
        Dim loEx As New R_Exception

        Try
            If (Not Directory.Exists(pcSourceFolder)) Then
                Throw New Exception("Target directory not found")
            End If

            If (Not Directory.Exists(pcTargetFolder)) Then
                Directory.CreateDirectory(pcTargetFolder)
            End If

            Dim lcEnumfile As IEnumerable(Of String) = Directory.EnumerateFiles(pcSourceFolder)
            For Each lcFile As String In lcEnumfile
                Dim lcFileNameNoExt As String = System.IO.Path.GetFileNameWithoutExtension(lcFile)
                ' The target keeps the source base name plus "-resized.jpg", so a.png and a.gif in
                ' one folder both write a-resized.jpg.
                Dim lcNewFileName As String = System.IO.Path.Combine(pcTargetFolder, lcFileNameNoExt & "-resized.jpg")
                ' If one resize throws, the loop stops there and the remaining files are not
                ' processed.
                R_SingleImageResize(pcSourceImagePath:=lcFile, pcTargetImagePath:=lcNewFileName, piMaxImageSize:=piMaxImageSize)
            Next
        Catch ex As Exception
            loEx.Add(ex)
        End Try
        loEx.ThrowExceptionIfErrors()
    End Sub

    Public Shared Sub R_SingleImageResize(pcSourceImagePath As String, pcTargetImagePath As String, piMaxImageSize As Int64)
        Dim loEx As New R_Exception
        Try
            ' The limit arrives in kilobytes, so 200 becomes 204800 bytes for comparison with file
            ' lengths.
            piMaxImageSize = piMaxImageSize * 1024

            If (Not File.Exists(pcSourceImagePath)) Then
                Throw New Exception("Image file not found")
            End If

            If (Not Directory.Exists(System.IO.Path.GetDirectoryName(pcTargetImagePath))) Then
                Directory.CreateDirectory(System.IO.Path.GetDirectoryName(pcTargetImagePath))
            End If

            Dim loFileInfo As New IO.FileInfo(pcSourceImagePath)
            Dim liQuality As Int32 = 0
            ' Larger sources start at lower quality: under 1024000 bytes gives 75, under 2048000
            ' gives 45, anything bigger gives 15. So a 1500000-byte file starts at 45.
            If (loFileInfo.Length < 1024000) Then
                liQuality = 75
            ElseIf (loFileInfo.Length < (1024000 * 2)) Then
                liQuality = 45
            Else
                liQuality = 15
            End If

            ' Sources at or under the limit are skipped, so no target file is produced for them.
            If (loFileInfo.Length > piMaxImageSize) Then
                Using img = Image.FromFile(pcSourceImagePath)
                    Using loMem As MemoryStream = DownscaleImage(img, piMaxImageSize, liQuality)
                        Using loTargetFile = File.Create(pcTargetImagePath)
                            loMem.CopyTo(loTargetFile)
                        End Using
                    End Using
                End Using
            End If
        Catch ex As Exception
            loEx.Add(ex)
        End Try
        loEx.ThrowExceptionIfErrors()
    End Sub


    Private Shared Function DownscaleImage(poPhoto As Image, piMaxImageSize As Int64, piQuality As Int32) As MemoryStream
        Dim loResult As MemoryStream = Nothing
        Dim liSize As Int64 = 0
        Dim loEnc As System.Drawing.Imaging.EncoderParameters
        Dim loScaled As Image = Nothing

        Dim loEx As New R_Exception

        Try
            loResult = New MemoryStream()
            Dim loJpegEncoder As ImageCodecInfo

            'just in case picture did exceed the normal max picture size

            Do
                ' Clears the previous attempt so that Length measures only the current encoding.
                loResult.SetLength(0)
                ' An EncoderParameters object has an array of EncoderParameter objects. In this case, there is only
                ' one EncoderParameter object in the array.

                loEnc = New EncoderParameters(1)
                ' Save the bitmap as a JPEG file with quality level
                loEnc.Param(0) = New EncoderParameter(System.Drawing.Imaging.Encoder.Quality, CLng(piQuality))
                loJpegEncoder = GetEncoderInfo("image/jpeg")
                poPhoto.Save(loResult, loJpegEncoder, loEnc)
                loEnc.Dispose()
                liSize = loResult.Length
                ' The JPEG quality drops by one per pass until the encoded size fits the limit.
                ' Once it is zero, each pass shrinks the image to nine tenths of its width and
                ' height instead.
                If piQuality > 0 Then
                    ' Quality drops after each encoding. A start of 75 therefore encodes at 75
                    ' down to 0, 76 passes, before any scaling.
                    piQuality = piQuality - 1
                Else
                    ' Integer division keeps whole pixels: 1000x750 becomes 900x675, then 810x607.
                    poPhoto = New Bitmap(poPhoto, poPhoto.Width * 9 \ 10, poPhoto.Height * 9 \ 10)
                    ' The new bitmap is drawn from the previous scaled one before that one is
                    ' disposed. loScaled only ever holds bitmaps made in this loop, so the
                    ' caller's image is not disposed here.
                    If loScaled IsNot Nothing Then loScaled.Dispose()
                    loScaled = poPhoto
                End If

            Loop While liSize > piMaxImageSize


            ' Rewinds so that the caller's CopyTo reads from the start; left at the end, the
            ' stream would copy nothing.
            loResult.Seek(0, SeekOrigin.Begin)

        Catch ex As Exception
            loEx.Add(ex)
        End Try
        ' Disposes the last scaled bitmap whether or not the encoding failed.
        If loScaled IsNot Nothing Then loScaled.Dispose()

        loEx.ThrowExceptionIfErrors()

        Return loResult
    End Function

    Private Shared Function GetEncoderInfo(pcMimeType As String) As ImageCodecInfo
        Dim j As Int32
        Dim encoders As ImageCodecInfo()

        Dim loEx As New R_Exception
        Try
            encoders = ImageCodecInfo.GetImageEncoders()
            j = 0
            ' Compares MIME types case-sensitively and returns the first match; the function
            ' returns Nothing when no encoder matches.
            While (j < encoders.Length)
                If (encoders(j).MimeType = pcMimeType) Then
                    Return encoders(j)
                End If

                j = j + 1
            End While
        Catch ex As Exception
            loEx.Add(ex)
        End Try

        loEx.ThrowExceptionIfErrors()

        Return Nothing
    End Function
End Class
