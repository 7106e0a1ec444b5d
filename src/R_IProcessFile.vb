''' <summary>
''' Contract for classes that handle a file given by an R_ProcessFilePar.
''' </summary>
Public Interface R_IProcessFile
    Sub R_ProcessFile(ByVal poProcessFile As R_ProcessFilePar)
End Interface
