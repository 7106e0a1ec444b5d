''' <summary>
''' Parameter for sending upload email with attachment's path (can be multiple attachments)
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Structure R_EmailEngineFrontPar
    ''' <summary>
    ''' The files here are named by FilePath, whereas R_EmailEngineCommandPar refers to them by Key
    ''' and adds CSMTP_TYPE_ID.
    ''' </summary>
    Public COMPANY_ID As String
    Public USER_ID As String
    Public PROGRAM_ID As String
    Public Message As R_EmailEngineMessage
    Public Attachments As List(Of R_EmailEngineFrontFile)
    Public Embeddeds As List(Of R_EmailEngineFrontFile)
End Structure

''' <summary>
''' Filename and FileId of attachment/embedded file
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Structure R_EmailEngineFrontFile
    ''' <summary>
    ''' The fields match R_EmailEngineBackFile, except that FilePath takes the place of Key.
    ''' </summary>
    Public FileId As String
    Public FileName As String
    Public FileExtension As String
    Public FilePath As String
End Structure
