' Serializable data contract pairing a group's item count with its sort string, both defaulted.
Imports System.ServiceModel
Imports System.Runtime.Serialization

<DataContract(Namespace:="R_Common"), Serializable()>
Public Class R_GroupHeader
    <DataMember()>
    Public Property count As Integer = 0

    <DataMember()>
    Public Property cGroupSort As String = ""

End Class
