' Creates objects by key from classes in assemblies that are loaded at run time. R_Register maps a
' key to an R_FactoryRegisterDTO. R_CreateInstance looks that entry up and has _DynamicLoadObject
' find the assembly, either already in the AppDomain or read from disk, and then the class. It
' builds the object with the given constructor arguments and casts it to R. The key dictionary is
' the only state, so a key must be registered before it is created.
Imports System.IO
Imports System.Reflection

Public Class R_Factory(Of K, R)
    Private _FactoryRegisters As Dictionary(Of K, R_FactoryRegisterDTO)

    Public Sub New()
        _FactoryRegisters = New Dictionary(Of K, R_FactoryRegisterDTO)
    End Sub

    ''' <summary>
    ''' Registering a key that already exists replaces its entry, so the last registration wins.
    ''' </summary>
    Public Sub R_Register(poKey As K, poRegisterDTO As R_FactoryRegisterDTO)
        If _FactoryRegisters.ContainsKey(poKey) Then
            _FactoryRegisters(poKey) = poRegisterDTO
        Else
            _FactoryRegisters.Add(poKey, poRegisterDTO)
        End If

    End Sub

    ''' <summary>
    ''' Every failure is added to an R_Exception and handed to ThrowExceptionIfErrors after the try.
    ''' Failures include an unregistered key, a missing file or class, and an object that will not
    ''' cast to R.
    ''' </summary>
    Public Function R_CreateInstance(poKey As K, Optional paParameters As Object() = Nothing) As R
        Dim loEx As New R_Exception
        Dim loRegisterDTO As R_FactoryRegisterDTO
        Dim loResult As R = Nothing
        Try
            If Not _FactoryRegisters.ContainsKey(poKey) Then
                Throw New Exception("Key " & poKey.ToString.Trim & " not registered yet")
            Else
                loRegisterDTO = _FactoryRegisters(poKey)

                loResult = CType(_DynamicLoadObject(loRegisterDTO.DllDirectory, loRegisterDTO.DllName, loRegisterDTO.DllNameSpace, loRegisterDTO.DllClassName, paParameters), R)
            End If

        Catch ex As Exception
            loEx.Add(ex)
        End Try

        loEx.ThrowExceptionIfErrors()

        Return loResult
    End Function

    Private Shared Function _DynamicLoadObject(pcDllDir As String, pcDllName As String, Optional pcNameSpace As String = Nothing, Optional pcObjectName As String = Nothing, Optional paParameters As Object() = Nothing) As Object
        Dim loAssembly As Assembly
        Dim lcFullPath As String
        Dim loType As Type
        Dim lcNameSpace As String
        Dim lcObjectName As String

        Dim loResult As Object = Nothing
        Try
            ' An empty namespace falls back to the DLL name, and an empty class name falls back to
            ' the namespace. For example, DllName "Billing" with both left blank resolves to the
            ' type Billing.Billing.
            If String.IsNullOrEmpty(pcNameSpace) Then
                lcNameSpace = pcDllName.Trim
            Else
                lcNameSpace = pcNameSpace.Trim
            End If

            If String.IsNullOrEmpty(pcObjectName) Then
                lcObjectName = lcNameSpace
            Else
                lcObjectName = pcObjectName.Trim
            End If

            'if not found on AppDomain try to find the dll on source
            loAssembly = _GetAssemblyFromDomain(pcDllName.Trim)

            If loAssembly Is Nothing Then
                lcFullPath = Path.Combine(pcDllDir, pcDllName.Trim & ".dll")

                If File.Exists(lcFullPath) Then
                    loAssembly = Assembly.LoadFrom(lcFullPath)
                Else
                    Throw New Exception("File " & lcFullPath.Trim & " not found")
                End If
            End If

            'mendapatkan class dari dll
            loType = loAssembly.GetType(lcNameSpace + "." + lcObjectName, False, True)

            ' GetType was called with throwOnError False and ignoreCase True, so a missing class
            ' comes back as Nothing and is reported here.
            If loType Is Nothing Then
                Throw New Exception("Class " & lcNameSpace.Trim & "." & lcObjectName.Trim & " not found")
            End If

            ' Passing Nothing for paParameters selects the parameterless constructor; otherwise
            ' the constructor that matches the supplied arguments is used.
            loResult = Activator.CreateInstance(loType, paParameters)

        Catch ex As Exception
            Throw ex
        End Try

        Return loResult
    End Function

    Private Shared Function _GetAssemblyFromDomain(pcAssemblyName As String) As Assembly
        Dim loAssembly As Assembly = Nothing

        ' Matches the simple assembly name, ignoring case, and takes the first loaded match;
        ' Nothing means no such assembly is loaded yet.
        loAssembly = (From x As Assembly In System.AppDomain.CurrentDomain.GetAssemblies() Where x.GetName().Name.Equals(pcAssemblyName.Trim(), StringComparison.InvariantCultureIgnoreCase) Select x).FirstOrDefault()

        Return loAssembly
    End Function
End Class
