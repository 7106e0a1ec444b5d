Imports System.ServiceModel

''' <summary>
''' R_LoadMailMergeDoc has no Svc_ prefix but is still an operation. WCF uses the method name as the
''' operation name, so renaming it changes what clients call.
''' </summary>
<ServiceContract()>
<R_BindingMode(eBindingMode.Regular)>
Public Interface IR_MailMergeService

#Region "Mail Merge Word"
    ''' <summary>
    ''' Get List Template Mail Merge and Excel
    ''' </summary>
    ''' <param name="poMailMergePar"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <OperationContract()>
    <FaultContract(GetType(R_ServiceExceptions))>
    Function Svc_R_LoadMailMergeTemplateList(ByVal poMailMergePar As R_MailMergePar) As List(Of R_MailMergePar)

    ''' <summary>
    ''' Load Mail Merge Document
    ''' </summary>
    ''' <param name="poMailMergePar"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <OperationContract()>
    <FaultContract(GetType(R_ServiceExceptions))>
    Function R_LoadMailMergeDoc(ByVal poMailMergePar As R_MailMergePar) As Byte()
#End Region


End Interface
