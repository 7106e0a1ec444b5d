' Stand-in for R_StreamExtendedLibrary, a library of the framework's maker that no registry serves.
' It holds only the StreamExtendedUtility members that R_StreamUtility(Of E) calls.
Imports System.ServiceModel
Imports System.Xml
Imports System.Xml.Serialization

Namespace R_StreamExtendedLibrary
    Public Class StreamExtendedUtility(Of E)
        ''' <summary>
        ''' Yields the records one by one, so they are enumerated only while a body is written.
        ''' </summary>
        Public Shared Iterator Function GetDatasImpl(poDatas As List(Of E)) As IEnumerable(Of E)
            For Each loData As E In poDatas
                Yield loData
            Next
        End Function

        ''' <summary>
        ''' Reads a "datas" body element holding one XmlSerializer element a record.
        ''' </summary>
        Public Shared Function GetAllDatas(poMessage As Channels.Message) As IEnumerable(Of E)
            Dim loResult As New List(Of E)
            Dim loSerializer As New XmlSerializer(GetType(E))
            Using loReader As XmlDictionaryReader = poMessage.GetReaderAtBodyContents()
                If loReader.IsEmptyElement Then Return loResult
                loReader.ReadStartElement("datas")
                loReader.MoveToContent()
                Do While loReader.NodeType = XmlNodeType.Element
                    loResult.Add(DirectCast(loSerializer.Deserialize(loReader), E))
                    loReader.MoveToContent()
                Loop
            End Using
            Return loResult
        End Function
    End Class
End Namespace
