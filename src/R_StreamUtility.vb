' Wraps a sequence of items as the body of a SOAP 1.1 WCF message, and reads items back from such
' a message. WriteToMessage passes the list through StreamExtendedUtility.GetDatasImpl and hands
' the result to the body writer. The body writer serializes each item with XmlSerializer inside
' one "datas" element. Reading is left entirely to StreamExtendedUtility.GetAllDatas.
Imports System.ServiceModel
Imports System.Xml
Imports R_StreamExtendedLibrary


Public Class R_StreamCustomBodyWriter(Of E)
    Inherits Channels.BodyWriter
    Private _Datas As IEnumerable(Of E)

    Public Sub New(poDatas As IEnumerable(Of E))
        ' Passing False makes the body unbuffered, so _Datas is enumerated only when the message
        ' body is actually written, not here.
        MyBase.New(False)
        _Datas = poDatas
    End Sub

    Protected Overrides Sub OnWriteBodyContents(writer As XmlDictionaryWriter)
        ' One serializer for type E serves every item, and each item becomes its own element under
        ' "datas". An empty sequence yields an empty "datas" element.
        Dim loSerialize As New System.Xml.Serialization.XmlSerializer(GetType(E))
        writer.WriteStartElement("datas")
        For Each loData In _Datas
            loSerialize.Serialize(writer, loData)
        Next
        writer.WriteEndElement()
    End Sub
End Class

Public Class R_StreamUtility(Of E)
    Public Shared Function WriteToMessage(poDatas As IEnumerable(Of E), Optional pcActionMessage As String = "GetDatas") As Channels.Message
        Dim loResult As Channels.Message
        ' poDatas must really be a List(Of E); any other IEnumerable makes DirectCast throw
        ' InvalidCastException before a message is created.
        loResult = Channels.Message.CreateMessage(Channels.MessageVersion.Soap11, pcActionMessage, New R_StreamCustomBodyWriter(Of E)(StreamExtendedUtility(Of E).GetDatasImpl(DirectCast(poDatas, List(Of E)))))
        Return loResult
    End Function

    Public Shared Function ReadFromMessage(poMessage As Channels.Message) As IEnumerable(Of E)
        Dim loResult As IEnumerable(Of E)
        loResult = StreamExtendedUtility(Of E).GetAllDatas(poMessage)
        Return loResult
    End Function
End Class
