Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

Public Class ImageTests
    ''' <summary>
    ''' Each test instance gets its own temporary folder, and xUnit creates a new instance for every
    ''' test, so files never collide.
    ''' </summary>
    Private ReadOnly _Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))).FullName

    ''' <summary>
    ''' Writes a square BMP of random-coloured pixels; seed 1 makes every run identical, and the
    ''' noise resists compression, so the size limit actually has work to do.
    ''' </summary>
    Private Function _Image(pcName As String, pnSize As Integer) As String
        Dim lcFile As String = Path.Combine(_Folder, pcName)
        Dim loRandom As New Random(1)
        Using loBitmap As New Bitmap(pnSize, pnSize)
            For lnX As Integer = 0 To pnSize - 1
                For lnY As Integer = 0 To pnSize - 1
                    loBitmap.SetPixel(lnX, lnY, Color.FromArgb(loRandom.Next(256), loRandom.Next(256), loRandom.Next(256)))
                Next
            Next
            loBitmap.Save(lcFile, ImageFormat.Bmp)
        End Using
        Return lcFile
    End Function

    ''' <summary>
    ''' A 300x300 source becomes a JPEG of at most 60 KB, counted as 60 * 1024 bytes, written into
    ''' an "out" folder that did not exist before.
    ''' </summary>
    <Fact>
    Public Sub SingleImageResize_WritesAJpegWithinTheLimit_OnlyForALargerSource()
        Dim lcTarget As String = Path.Combine(_Folder, "out", "large.jpg")
        R_ImageResizer.R_SingleImageResize(_Image("large.bmp", 300), lcTarget, 60)
        Assert.InRange(New FileInfo(lcTarget).Length, 1, 60 * 1024)
        Using loImage As Image = Image.FromFile(lcTarget)
            Assert.Equal(ImageFormat.Jpeg.Guid, loImage.RawFormat.Guid)
        End Using

        Dim lcHuge As String = _Image("huge.bmp", 300)
        ' A 2 KB limit is hard to reach, so the call is bounded by a one-minute wait, which fails
        ' the test if the resize never finishes.
        Assert.True(Task.Run(Sub() R_ImageResizer.R_SingleImageResize(lcHuge, lcTarget, 2)).Wait(TimeSpan.FromMinutes(1)))
        Assert.InRange(New FileInfo(lcTarget).Length, 1, 2 * 1024)

        ' A 10x10 source is already under the limit, so no target file is written; a missing
        ' source raises "Image file not found".
        R_ImageResizer.R_SingleImageResize(_Image("small.bmp", 10), Path.Combine(_Folder, "small.jpg"), 60)
        Assert.False(File.Exists(Path.Combine(_Folder, "small.jpg")))
        Assert.Equal("Image file not found", Assert.Throws(Of R_Exception)(Sub() R_ImageResizer.R_SingleImageResize(Path.Combine(_Folder, "none.bmp"), lcTarget, 60)).ErrorList.Single.ErrDescp)
    End Sub

    <Fact>
    Public Sub BatchImageResize_WritesEachLargeFile_AndThrowsForAMissingFolder()
        ' Only photo.bmp is in this instance's folder, so the batch writes exactly one output,
        ' named after the source with "-resized.jpg"; a missing source folder raises R_Exception.
        _Image("photo.bmp", 300)
        R_ImageResizer.R_BatchImageResize(_Folder, Path.Combine(_Folder, "resized"), 60)
        Assert.Equal(New String() {"photo-resized.jpg"}, Directory.GetFiles(Path.Combine(_Folder, "resized")).Select(Function(x) Path.GetFileName(x)).ToArray)
        Assert.Throws(Of R_Exception)(Sub() R_ImageResizer.R_BatchImageResize(Path.Combine(_Folder, "none"), _Folder, 60))
    End Sub
End Class
