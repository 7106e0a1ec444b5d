Imports System.Security.Cryptography
Imports System.Text

Namespace Encryption
    ''' <summary>
    ''' Bytes to encrypt or hash, made from UTF-8 text, from bytes or from hex.
    ''' </summary>
    Public Class Data
        Private _Bytes As Byte()

        Public Sub New()
            _Bytes = New Byte() {}
        End Sub

        Public Sub New(ByVal pcText As String)
            _Bytes = Encoding.UTF8.GetBytes(pcText)
        End Sub

        Public Sub New(ByVal pnBytes As Byte())
            _Bytes = pnBytes
        End Sub

        Friend ReadOnly Property Bytes As Byte()
            Get
                Return _Bytes
            End Get
        End Property

        ''' <summary>
        ''' The bytes as upper-case hex, two digits a byte; the setter reads such a string.
        ''' </summary>
        Public Property Hex As String
            Get
                Return ToHex()
            End Get
            Set(value As String)
                Dim lnBytes(value.Length \ 2 - 1) As Byte
                For lnIndex As Integer = 0 To lnBytes.Length - 1
                    lnBytes(lnIndex) = Convert.ToByte(value.Substring(lnIndex * 2, 2), 16)
                Next
                _Bytes = lnBytes
            End Set
        End Property

        Public Function ToHex() As String
            Return BitConverter.ToString(_Bytes).Replace("-", "")
        End Function

        ''' <summary>
        ''' The bytes as UTF-8 text.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Encoding.UTF8.GetString(_Bytes)
        End Function
    End Class

    ''' <summary>
    ''' Symmetric encryption with CBC and PKCS7 padding.
    ''' </summary>
    Public Class Symmetric
        Public Enum Provider
            Rijndael
        End Enum

        ''' <summary>
        ''' The initialisation vector used when the default one is asked for: one block long.
        ''' </summary>
        Private Const _DefaultInitializationVector As String = "R_Common.Vector!"
        Private _UseDefaultInitializationVector As Boolean

        ''' <summary>
        ''' Rijndael is the only provider. Without the default vector, a new random one is written
        ''' in front of the encrypted bytes.
        ''' </summary>
        Public Sub New(ByVal peProvider As Provider, ByVal plUseDefaultInitializationVector As Boolean)
            _UseDefaultInitializationVector = plUseDefaultInitializationVector
        End Sub

        Public Function Encrypt(ByVal poData As Data, ByVal poKey As Data) As Data
            Using loAlgorithm As SymmetricAlgorithm = _CreateAlgorithm(poKey)
                If Not _UseDefaultInitializationVector Then loAlgorithm.GenerateIV()
                Using loEncryptor As ICryptoTransform = loAlgorithm.CreateEncryptor()
                    Dim lnResult As Byte() = loEncryptor.TransformFinalBlock(poData.Bytes, 0, poData.Bytes.Length)
                    If Not _UseDefaultInitializationVector Then lnResult = loAlgorithm.IV.Concat(lnResult).ToArray
                    Return New Data(lnResult)
                End Using
            End Using
        End Function

        Public Function Decrypt(ByVal poData As Data, ByVal poKey As Data) As Data
            Dim lnStart As Integer = 0
            Using loAlgorithm As SymmetricAlgorithm = _CreateAlgorithm(poKey)
                If Not _UseDefaultInitializationVector Then
                    lnStart = loAlgorithm.IV.Length
                    loAlgorithm.IV = poData.Bytes.Take(lnStart).ToArray
                End If
                Using loDecryptor As ICryptoTransform = loAlgorithm.CreateDecryptor()
                    Return New Data(loDecryptor.TransformFinalBlock(poData.Bytes, lnStart, poData.Bytes.Length - lnStart))
                End Using
            End Using
        End Function

        ''' <summary>
        ''' The key's bytes are padded with zeros up to the smallest legal key size that holds
        ''' them, and cut at the largest.
        ''' </summary>
        Private Function _CreateAlgorithm(ByVal poKey As Data) As SymmetricAlgorithm
            Dim loAlgorithm As New RijndaelManaged
            Dim loSizes As KeySizes = loAlgorithm.LegalKeySizes(0)
            Dim lnBits As Integer = loSizes.MinSize

            loAlgorithm.Mode = CipherMode.CBC
            loAlgorithm.Padding = PaddingMode.PKCS7
            Do While lnBits < poKey.Bytes.Length * 8 AndAlso lnBits < loSizes.MaxSize
                lnBits += loSizes.SkipSize
            Loop
            Dim lnKey(lnBits \ 8 - 1) As Byte
            Array.Copy(poKey.Bytes, lnKey, Math.Min(poKey.Bytes.Length, lnKey.Length))
            loAlgorithm.Key = lnKey
            loAlgorithm.IV = Encoding.ASCII.GetBytes(_DefaultInitializationVector)
            Return loAlgorithm
        End Function
    End Class

    ''' <summary>
    ''' A hash of data followed by a salt.
    ''' </summary>
    Public Class Hash
        Public Enum Provider
            MD5
        End Enum

        ''' <summary>
        ''' MD5 is the only provider.
        ''' </summary>
        Public Sub New(ByVal peProvider As Provider)
        End Sub

        Public Function Calculate(ByVal poData As Data, ByVal poSalt As Data) As Data
            Using loMD5 As MD5 = MD5.Create()
                Return New Data(loMD5.ComputeHash(poData.Bytes.Concat(poSalt.Bytes).ToArray))
            End Using
        End Function
    End Class
End Namespace
