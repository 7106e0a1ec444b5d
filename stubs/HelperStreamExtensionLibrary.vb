' Stand-in for HelperStreamExtensionLibrary, a library of the framework's maker that no registry
' serves. It holds only the Slices extension that R_Utility.R_GetChunkData calls.
Imports System.Runtime.CompilerServices

Namespace HelperStreamExtensionLibrary
    Public Module StreamExtensions
        ''' <summary>
        ''' Yields pnData in consecutive slices of pnSize bytes; the last one is shorter, or with
        ''' plPad filled up to pnSize with zeros.
        ''' </summary>
        <Extension()>
        Public Iterator Function Slices(pnData As Byte(), pnSize As Integer, plPad As Boolean) As IEnumerable(Of Byte())
            Dim lnLength As Integer
            For lnStart As Integer = 0 To pnData.Length - 1 Step pnSize
                lnLength = Math.Min(pnSize, pnData.Length - lnStart)
                Dim lnSlice(If(plPad, pnSize, lnLength) - 1) As Byte
                Array.Copy(pnData, lnStart, lnSlice, 0, lnLength)
                Yield lnSlice
            Next
        End Function
    End Module
End Namespace
