''' <summary>
''' Parameter for locking
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Structure R_LockPar
    ''' <summary>
    ''' R_LockPar and R_UnlockPar have identical fields but are distinct types, so values must be
    ''' copied field by field.
    ''' </summary>
    Public Company_Id As String
    Public User_Id As String
    Public Program_Id As String
    Public Table_Name As String
    Public Key_Value As String
End Structure

''' <summary>
''' Parameter for unlocking
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Structure R_UnlockPar
    Public Company_Id As String
    Public User_Id As String
    Public Program_Id As String
    Public Table_Name As String
    Public Key_Value As String
End Structure

''' <summary>
''' Result of locking
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Structure R_StructureLockResult
    ''' <summary>
    ''' All three locking operations return this, including Svc_R_GetLockBy.
    ''' </summary>
    Public IsSuccess As Boolean
    Public LockBy As String
    Public Message As String
End Structure
