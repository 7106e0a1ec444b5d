' Empty serializable type for print parameters; it declares no members.
Imports R_Common.R_StreamExtensions

<Serializable()>
Public Class R_PrintPar

End Class
