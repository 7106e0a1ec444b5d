Imports System.ServiceModel

''' <summary>
''' A lock outcome can come back either as an R_ServiceExceptions fault or in IsSuccess, so callers
''' check both. Svc_R_GetLockBy takes an R_UnlockPar, not an R_LockPar.
''' </summary>
<ServiceContract()>
<R_BindingMode(eBindingMode.Regular)>
Public Interface IR_LockingService

#Region "LOCKING"

    ''' <summary>
    ''' Lock Object
    ''' </summary>
    ''' <param name="poLockPar"></param>
    ''' <remarks></remarks>
    <OperationContract>
    <FaultContract(GetType(R_ServiceExceptions))>
    Function Svc_R_Lock(ByVal poLockPar As R_LockPar) As R_StructureLockResult

    ''' <summary>
    ''' Unlock Object
    ''' </summary>
    ''' <param name="poUnlockPar"></param>
    ''' <remarks></remarks>
    <OperationContract>
    <FaultContract(GetType(R_ServiceExceptions))>
    Function Svc_R_Unlock(ByVal poUnlockPar As R_UnlockPar) As R_StructureLockResult

    ''' <summary>
    ''' Get Key Value in lock file
    ''' </summary>
    ''' <param name="poUnlockPar"></param>
    ''' <remarks></remarks>
    <OperationContract>
    <FaultContract(GetType(R_ServiceExceptions))>
    Function Svc_R_GetLockBy(ByVal poUnlockPar As R_UnlockPar) As R_StructureLockResult

#End Region

End Interface
