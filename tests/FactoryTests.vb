Imports System.IO

''' <summary>
''' Its two constructors set Name differently, so a test can tell which constructor the factory
''' called.
''' </summary>
Public Class BatchPlugin
    Implements R_IBatchProcess
    Public ReadOnly Name As String = "default"

    Public Sub New()
    End Sub

    Public Sub New(pcName As String)
        Name = pcName
    End Sub

    Public Sub R_BatchProcess(poBatchProcessPar As R_BatchProcessPar) Implements R_IBatchProcess.R_BatchProcess
    End Sub
End Class

Public Class FactoryTests
    <Fact>
    Public Sub CreateInstance_FromTheLoadedAssembly_WithAndWithoutNames()
        ' Assembly and class names match regardless of case, and an explicit namespace may be
        ' given; passing an argument array selects the one-string constructor.
        Dim loFactory As New R_Factory(Of String, R_IBatchProcess)
        loFactory.R_Register("plain", New R_FactoryRegisterDTO With {.DllName = "RCommon.Tests", .DllClassName = "BatchPlugin"})
        loFactory.R_Register("named", New R_FactoryRegisterDTO With {.DllName = "rcommon.tests", .DllNameSpace = "RCommon.Tests", .DllClassName = "batchplugin"})

        Assert.Equal("default", DirectCast(loFactory.R_CreateInstance("plain"), BatchPlugin).Name)
        Assert.Equal("given", DirectCast(loFactory.R_CreateInstance("named", New Object() {"given"}), BatchPlugin).Name)
    End Sub

    <Fact>
    Public Sub CreateInstance_Errors()
        ' An unregistered key reports "Key 3 not registered yet"; an entry with no class name
        ' reports the assembly name doubled as the class; with a directory set, a missing DllName
        ' plus ".dll" is reported with its full path.
        Dim loFactory As New R_Factory(Of Integer, R_IBatchProcess)
        loFactory.R_Register(1, New R_FactoryRegisterDTO With {.DllName = "RCommon.Tests"})
        loFactory.R_Register(2, New R_FactoryRegisterDTO With {.DllName = "NoSuchPlugin", .DllDirectory = Path.GetTempPath()})

        Assert.Equal("Key 3 not registered yet", Assert.Throws(Of R_Exception)(Function() loFactory.R_CreateInstance(3)).ErrorList.Single.ErrDescp)
        Assert.Equal("Class RCommon.Tests.RCommon.Tests not found", Assert.Throws(Of R_Exception)(Function() loFactory.R_CreateInstance(1)).ErrorList.Single.ErrDescp)
        Assert.Equal("File " & Path.Combine(Path.GetTempPath(), "NoSuchPlugin.dll") & " not found", Assert.Throws(Of R_Exception)(Function() loFactory.R_CreateInstance(2)).ErrorList.Single.ErrDescp)
    End Sub
End Class
