Imports System.ServiceModel
Imports System.ServiceModel.Description

<Serializable()>
Public Class SampleDTO
    Inherits R_DTOBase
    ''' <summary>
    ''' Qty is a plain Integer here, so every record carries a number.
    ''' </summary>
    Public Property Code As String
    Public Property Qty As Integer
End Class

Public Class WcfTests
    <Fact>
    Public Sub GetWCFServiceUrl_AddsSlash_MissingNameGivesEmpty()
        ' With no name, the call reads the same setting as the explicit "wcf_default_service_url",
        ' and the result ends with a slash.
        Assert.Equal("http://127.0.0.1:8080/Services/", R_WCFUtility.R_GetWCFServiceUrl())
        Assert.Equal("http://127.0.0.1:8080/Services/", R_WCFUtility.R_GetWCFServiceUrl("wcf_default_service_url"))
        ' An unknown setting name gives an empty string rather than an exception.
        Assert.Equal("", R_WCFUtility.R_GetWCFServiceUrl("NO_SUCH_URL"))
    End Sub

    <Fact>
    Public Sub Behaviors_AreBuiltFromTheConfiguration()
        ' The parameterless R_WCFUtility calls and the R_Utility calls given the default names
        ' must give the same single behavior.
        Assert.IsType(Of ServiceDebugBehavior)(R_WCFUtility._GetServiceBehavior().Single())
        Assert.StartsWith("DataContractSerializer", R_WCFUtility._GetEndPointBehavior().Single().GetType.Name)
        Assert.IsType(Of ServiceDebugBehavior)(R_Utility._GetServiceBehavior("DefaultServiceBehavior").Single())
        Assert.StartsWith("DataContractSerializer", R_Utility._GetEndPointBehavior("DefaultEndPointBehavior").Single().GetType.Name)
    End Sub

    <Fact>
    Public Sub GetBinding_FollowsTheBindingModeAttribute()
        ' IR_LockingService gets a buffered BasicHttpBinding that accepts messages up to 1048576
        ' bytes (1024 × 1024).
        Dim loBinding = DirectCast(R_WCFUtility._GetBinding(GetType(IR_LockingService)), BasicHttpBinding)
        Assert.Equal(1048576, loBinding.MaxReceivedMessageSize)
        Assert.Equal(TransferMode.Buffered, loBinding.TransferMode)
        ' A type with no binding attribute, here String, still gets the same BasicHttpBinding
        ' size.
        Assert.Equal(1048576, DirectCast(R_WCFUtility._GetBinding(GetType(String)), BasicHttpBinding).MaxReceivedMessageSize)
    End Sub

    <Fact>
    Public Sub Contracts_AreValidWcfContracts()
        For Each loType As Type In {GetType(IR_EmailEngineService), GetType(IR_LicenseActivationService), GetType(IR_LockingService),
                                    GetType(IR_MailMergeService), GetType(IR_PivotService), GetType(IR_ProcessAndUploadService),
                                    GetType(IR_SecurityPolicyService), GetType(R_ICommonServicebase(Of SampleDTO))}
            ' GetContract throws if the type is not a valid service contract, so the loop also
            ' checks that.
            Dim loContract As ContractDescription = ContractDescription.GetContract(loType)
            Assert.NotEmpty(loContract.Operations)
            ' Every operation must declare exactly one fault, typed R_ServiceExceptions.
            Assert.All(loContract.Operations, Sub(x) Assert.Equal(GetType(R_ServiceExceptions), x.Faults.Single().DetailType))
        Next
    End Sub

    <Fact>
    Public Sub StreamUtility_WritesAndReadsTheRecords()
        Dim loList As New List(Of SampleDTO) From {New SampleDTO With {.Code = "A", .Qty = 1}, New SampleDTO With {.Code = "B", .Qty = 2}}
        Dim loMessage = R_StreamUtility(Of SampleDTO).WriteToMessage(loList)
        ' A Message can be read only once, so it is buffered before being read back.
        Dim loBuffer = loMessage.CreateBufferedCopy(Integer.MaxValue)
        Dim loBack = R_StreamUtility(Of SampleDTO).ReadFromMessage(loBuffer.CreateMessage()).ToList
        ' "A1B2" confirms both the values and the order of the records.
        Assert.Equal("A1B2", String.Concat(loBack.Select(Function(x) x.Code & x.Qty)))
    End Sub
End Class
