Imports System.IO
Imports System.Security.Cryptography
Imports log4net
Imports System.Reflection
Imports System.Text
Imports System.ComponentModel
Imports HelperStreamExtensionLibrary

Public Class R_Utility
#Region " Modul Data "
    ''' <summary>
    ''' Key text handed to Decrypt for the two hex constants below and for the value read during the
    ''' machine check; Decrypt trims and uppercases it before building the cipher key.
    ''' </summary>
    Private Const STR_SaltKey As String = "SaltKey" 'Name => Prefix URL Frontend + SaltKey; Value => PublicKey 
    ''' <summary>
    ''' Hex ciphertext that is decrypted with STR_SaltKey at run time to get the name of the
    ''' registry value or appSettings key holding the encrypted machine identifier.
    ''' </summary>
    Private Const STR_ProperBehavior As String = "861FE5A68C209AD4896F560101D3B058"
    ''' <summary>
    ''' Hex ciphertext whose decrypted text becomes the message of the exception raised when the
    ''' machine check fails for any reason other than a missing registry value.
    ''' </summary>
    Private Const STR_ProperMessage As String = "7F5586BF911E4B9F5AD6B970132C92CB20E50C588A8BE0BC94F07F267A28215A"
    ''' <summary>
    ''' Cached behaviors section of the application's configuration. It is filled lazily by
    ''' _InitSection on the first call to either behavior getter and is then reused for the life of
    ''' the process.
    ''' </summary>
    Private Shared loBehaviorSection As System.ServiceModel.Configuration.BehaviorsSection = Nothing
    ''' <summary>
    ''' Set only after a successful check in _GetProperBehavior, so later calls return at once
    ''' without touching the registry, configuration or WMI again.
    ''' </summary>
    Private Shared llRunningProperly As Boolean = False
#End Region
#Region "Utility on related with Microsoft Libraries"

#Region "Service And EndPoint Behavior"
    ''' <summary>
    ''' Reads the current AppDomain's own configuration file through a mapped exe configuration and
    ''' caches its system.serviceModel behaviors section. If that section group is absent, the
    ''' TryCast yields Nothing and the next statement fails with a NullReferenceException, which
    ''' reaches the caller of the behavior getter.
    ''' </summary>
    Private Shared Sub _InitSection()
        Dim lcConfigFile As String = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile
        'Create a configuration file map.
        Dim oConfigFile = New System.Configuration.ExeConfigurationFileMap()
        'Set the configuration file to the name of your configuration file.
        oConfigFile.ExeConfigFilename = lcConfigFile

        'Open the configuration file.
        Dim oConfig As System.Configuration.Configuration = System.Configuration.ConfigurationManager.OpenMappedExeConfiguration(oConfigFile, System.Configuration.ConfigurationUserLevel.None)

        'Get the service model section.
        Dim oServiceModel As System.ServiceModel.Configuration.ServiceModelSectionGroup = TryCast(oConfig.SectionGroups("system.serviceModel"), System.ServiceModel.Configuration.ServiceModelSectionGroup)

        'Get service behavior.
        loBehaviorSection = DirectCast(oServiceModel.Sections("behaviors"), System.ServiceModel.Configuration.BehaviorsSection)
    End Sub
    ''' <summary>
    ''' Builds live IServiceBehavior objects from the named serviceBehavior entry in configuration,
    ''' so code that creates hosts in code can reuse behaviors declared in the config file. It
    ''' returns an empty list when the entry has no child elements.
    ''' </summary>
    Public Shared Function _GetServiceBehavior(ByVal pcName As String) As List(Of System.ServiceModel.Description.IServiceBehavior)
        Dim loRtn As New List(Of System.ServiceModel.Description.IServiceBehavior)

        'Get the service model section.
        If loBehaviorSection Is Nothing Then _InitSection()

        'Get the specific behaviors section given you pass in the name of your service behavior.
        Dim loBehavior As System.ServiceModel.Configuration.ServiceBehaviorElement = loBehaviorSection.ServiceBehaviors(pcName)
        Dim loConfigBehaviorUsed As System.ServiceModel.Configuration.BehaviorExtensionElement

        ' loop through all config elements within the section and create/add the behaviors.
        For Each loConfigBehaviorUsed In loBehavior

            'get the type of this behavior extension element type.
            Dim loBehaviorType As Type = loConfigBehaviorUsed.[GetType]()
            'get the CreateBehavior method.
            Dim loCreateBehaviorMethod As Reflection.MethodInfo = loBehaviorType.GetMethod("CreateBehavior", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            If loCreateBehaviorMethod IsNot Nothing Then
                'invoke the CreateBehavior method on the BehaviorExtensionElement.
                Dim loAddedBehavior As System.ServiceModel.Description.IServiceBehavior = TryCast(loCreateBehaviorMethod.Invoke(loConfigBehaviorUsed, Nothing), System.ServiceModel.Description.IServiceBehavior)
                ' An element whose created object is not a service behavior fails the TryCast and
                ' is dropped without error.
                If loAddedBehavior IsNot Nothing Then loRtn.Add(loAddedBehavior)
            End If
        Next

        Return loRtn
    End Function
    ''' <summary>
    ''' Works like _GetServiceBehavior, but reads the endpointBehaviors collection and keeps only
    ''' objects that implement IEndpointBehavior.
    ''' </summary>
    Public Shared Function _GetEndPointBehavior(ByVal pcName As String) As List(Of System.ServiceModel.Description.IEndpointBehavior)
        Dim loRtn As New List(Of System.ServiceModel.Description.IEndpointBehavior)

        'Get the service model section.
        If loBehaviorSection Is Nothing Then _InitSection()

        'Get the specific behaviors section given you pass in the name of your service behavior.
        Dim loBehavior As System.ServiceModel.Configuration.EndpointBehaviorElement = loBehaviorSection.EndpointBehaviors(pcName)
        Dim loConfigBehaviorUsed As System.ServiceModel.Configuration.BehaviorExtensionElement

        ' loop through all config elements within the section and create/add the behaviors.
        For Each loConfigBehaviorUsed In loBehavior

            'get the type of this behavior extension element type.
            Dim loBehaviorType As Type = loConfigBehaviorUsed.[GetType]()
            'get the CreateBehavior method.
            Dim loCreateBehaviorMethod As Reflection.MethodInfo = loBehaviorType.GetMethod("CreateBehavior", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            If loCreateBehaviorMethod IsNot Nothing Then
                'invoke the CreateBehavior method on the BehaviorExtensionElement.
                Dim loAddedBehavior As System.ServiceModel.Description.IEndpointBehavior = TryCast(loCreateBehaviorMethod.Invoke(loConfigBehaviorUsed, Nothing), System.ServiceModel.Description.IEndpointBehavior)
                ' Created objects that are not endpoint behaviors are skipped silently, as in the
                ' service variant.
                If loAddedBehavior IsNot Nothing Then loRtn.Add(loAddedBehavior)
            End If
        Next

        Return loRtn
    End Function
#End Region
    ''' <summary>
    ''' Checks that the stored, encrypted identifier matches this machine's processor id. The name
    ''' of the setting is Decrypt(STR_ProperBehavior). Its value comes from HKLM at design time or
    ''' from appSettings otherwise. That value is decrypted, trimmed and compared with
    ''' _GetBehaviorId. Success is remembered in llRunningProperly. Every failure surfaces as an
    ''' exception.
    ''' </summary>
    Public Shared Sub _GetProperBehavior(Optional ByVal llDesignTime As Boolean = False)
        If Not llRunningProperly Then
            Try
                Dim lcResult As String
                If llDesignTime Then
                    ' Opened read-only. If the subkey does not exist, OpenSubKey returns Nothing
                    ' and GetValue throws, which falls into the generic failure message rather
                    ' than the "RFE" branch.
                    Dim loSetReg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Sollania\R_FrontEnd", False)
                    ' "0" is the default when the value is missing. It is turned into the "RFE"
                    ' marker below so that a missing value gets its own message.
                    lcResult = CType(loSetReg.GetValue(Decrypt(STR_ProperBehavior, STR_SaltKey), "0"), String)
                    If lcResult = "0" Then Throw New Exception("RFE")
                Else
                    ' A missing appSettings key gives Nothing, and Trim then throws, so it also
                    ' ends in the generic failure message.
                    lcResult = System.Configuration.ConfigurationManager.AppSettings(Decrypt(STR_ProperBehavior, STR_SaltKey)).Trim
                End If
                ' A decryption failure throws "Decrypt process Fail" from Decrypt, which is also
                ' caught below and replaced by the generic message. The comparison is ordinal and
                ' case-sensitive.
                If Not _GetBehaviorId.Equals(Decrypt(lcResult, STR_SaltKey).Trim) Then Throw New Exception("")
                llRunningProperly = True
            Catch ex As Exception
                ' Only the marker thrown at design time maps to the serial-number message. Any
                ' other exception, including a null reference, produces the decrypted
                ' STR_ProperMessage text.
                If ex.Message.Trim = "RFE" Then
                    Throw New Exception("R_FrontEnd - Cannot Find Serial Number")
                Else
                    Throw New Exception(Decrypt(STR_ProperMessage, STR_SaltKey))
                End If
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Queries WMI for Win32_Processor and returns the trimmed ProcessorId of the first instance
    ''' that has one. On a machine with several processors, enumeration order decides which id is
    ''' used. If no instance reports an id, the placeholder "UNKNOWNID0000" is returned.
    ''' </summary>
    Public Shared Function _GetBehaviorId() As String
        Dim lcResult As String = "UNKNOWNID0000"
        Dim loSearch = New Management.ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_Processor")
        Dim loProcessor As Management.ManagementObject

        For Each loProcessor In loSearch.Get
            If loProcessor("ProcessorId") IsNot Nothing Then
                lcResult = loProcessor("ProcessorId").ToString.Trim
                Exit For
            End If
        Next
        Return lcResult
    End Function
    ''' <summary>
    ''' Same pattern as _GetBehaviorId, but reads the SerialNumber of the first
    ''' Win32_OperatingSystem instance. It falls back to the same placeholder when none is found.
    ''' </summary>
    Public Shared Function _GetBehaviorSerialId() As String
        Dim lcResult As String = "UNKNOWNID0000"
        Dim loSearch = New Management.ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_OperatingSystem")
        Dim loProcessor As Management.ManagementObject

        For Each loProcessor In loSearch.Get
            If loProcessor("SerialNumber") IsNot Nothing Then
                lcResult = loProcessor("SerialNumber").ToString.Trim
                Exit For
            End If
        Next
        Return lcResult
    End Function

#Region "Context Related"
    ''' <summary>
    ''' The context members below are thin pass-throughs to R_Common.R_Context, so callers can reach
    ''' both the streaming and the ordinary context through R_Utility alone.
    ''' </summary>
    Public Shared Sub R_SetStreamingContext(ByVal poData As Dictionary(Of String, Object))
        R_Common.R_Context.R_SetStreamingContext(poData)
    End Sub

    Public Shared Sub R_SetStreamingContext(ByVal pcKey As String, ByVal poObject As Object)
        R_Common.R_Context.R_SetStreamingContext(pcKey, poObject)
    End Sub

    Public Shared Function R_GetStreamingContext(ByVal pcKey As String) As Object
        Return R_Common.R_Context.R_GetStreamingContext(pcKey)
    End Function

    Public Shared Function R_GetStreamingContext() As Dictionary(Of String, Object)
        Return R_Common.R_Context.R_GetStreamingContext()
    End Function

    ''' <summary>
    ''' The non-streaming context overloads mirror the streaming ones: a whole dictionary, a single
    ''' key/value pair, or a read by key or in full.
    ''' </summary>
    Public Shared Sub R_SetContext(ByVal poData As Dictionary(Of String, Object))
        R_Common.R_Context.R_SetContext(poData)
    End Sub

    Public Shared Sub R_SetContext(ByVal pcKey As String, ByVal poObject As Object)
        R_Common.R_Context.R_SetContext(pcKey, poObject)
    End Sub

    Public Shared Function R_GetContext(ByVal pcKey As String) As Object
        Return R_Common.R_Context.R_GetContext(pcKey)
    End Function

    Public Shared Function R_GetContext() As Dictionary(Of String, Object)
        Return R_Common.R_Context.R_GetContext()
    End Function
#End Region
#Region "GetMessage Related"
    ''' <summary>
    ''' Looks up a localized message by id in a resource set inside the assembly named pcDllname. An
    ''' assembly already loaded in the AppDomain is preferred, matched on its simple name without
    ''' regard to case. Otherwise it loads "&lt;name&gt;.dll" from a path relative to the current
    ''' directory. Errors come back as text in the form "[id] - reason" rather than as exceptions.
    ''' </summary>
    Public Shared Function R_GetMessage(ByVal pcDllname As String, ByVal pcMsgId As String, Optional ByVal poCulture As System.Globalization.CultureInfo = Nothing, Optional ByVal pcResourceName As String = "") As String
        Dim lcMessage As String = ""

        Try
            ''get message from dll which is in the same folder as component dll
            Dim lcResourceName As String
            Dim loRes As System.Resources.ResourceManager
            Dim loAsx As Reflection.Assembly = (From myAsm As Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()
                                                Where myAsm.GetName().Name.Equals(pcDllname.Trim, StringComparison.InvariantCultureIgnoreCase)
                                                Select myAsm).FirstOrDefault

            If loAsx Is Nothing Then
                Try
                    ' If the load fails, the reason is replaced by "N/A", so the caller receives
                    ' "[id] - N/A".
                    loAsx = Assembly.LoadFrom(pcDllname.Trim & ".dll")
                Catch ex As Exception
                    Throw New Exception("N/A")
                End Try
            End If

            ' The dll name doubles as the root namespace of the resource. For pcDllname "Abc.Core"
            ' with no pcResourceName, the base name becomes "Abc.Core.abc.core_msgrsc".
            Dim lcNameSpace As String = pcDllname.Trim
            lcResourceName = pcResourceName.Trim
            If String.IsNullOrEmpty(pcResourceName) Then
                lcResourceName = lcNameSpace.ToLower & "_msgrsc"
            End If
            'if the poCulture is nothing, take it from the context or the current UI culture
            Dim loCult As Globalization.CultureInfo
            loCult = poCulture
            If poCulture Is Nothing Then
                ' Culture precedence is: explicit argument, then the CULTURE entry of the internal
                ' context, then the thread's UI culture. If the CULTURE entry itself is Nothing,
                ' ToString throws and the message becomes "[id] - " plus the error text.
                If R_Context._GetInternalContext() Is Nothing Then
                    loCult = Threading.Thread.CurrentThread.CurrentUICulture
                Else
                    loCult = New Globalization.CultureInfo(R_Context._GetInternalContext(R_InternalContextVarEnumerator.CULTURE).ToString)
                End If
            End If

            loRes = New System.Resources.ResourceManager(lcNameSpace & "." & lcResourceName, loAsx)
            ' Message ids are matched case-insensitively. When the resource set is found but the
            ' id is not, GetString returns Nothing rather than an error string.
            loRes.IgnoreCase = True
            lcMessage = loRes.GetString(pcMsgId, loCult)
        Catch ex As Exception
            lcMessage = "[" & pcMsgId.Trim & "] - " & ex.Message
        End Try

        Return lcMessage
    End Function
    ''' <summary>
    ''' Same lookup as the dll-name overload, but both the namespace and the assembly come from
    ''' poRefType, so no assembly search or load is needed. A type in the global namespace has a
    ''' Nothing Namespace, and Trim then throws; this is reported through the generic "[Error for
    ''' MsgId=…]" text.
    ''' </summary>
    Public Shared Function R_GetMessage(ByVal poRefType As System.Type, ByVal pcMsgId As String, Optional ByVal poCulture As System.Globalization.CultureInfo = Nothing, Optional ByVal pcResourceName As String = "") As String
        Dim lcResult As String = ""
        Try
            If poRefType Is Nothing Then
                Throw New Exception("Parameter Reference Type cannot null")
            End If

            ''get message from dll which is in the same folder as component dll
            Dim lcResourceName As String
            Dim loRes As System.Resources.ResourceManager

            Dim lcNameSpace As String = poRefType.Namespace.Trim
            lcResourceName = pcResourceName.Trim
            If String.IsNullOrEmpty(pcResourceName) = True Then
                lcResourceName = lcNameSpace.ToLower & "_msgrsc"
            End If
            'if the poCulture is nothing, take it from the context or the current UI culture
            Dim loCult As Globalization.CultureInfo
            loCult = poCulture
            If poCulture Is Nothing Then
                If R_Context._GetInternalContext() Is Nothing Then
                    loCult = Threading.Thread.CurrentThread.CurrentUICulture
                Else
                    loCult = New Globalization.CultureInfo(R_Context._GetInternalContext(R_InternalContextVarEnumerator.CULTURE).ToString)
                End If
            End If

            loRes = New System.Resources.ResourceManager(lcNameSpace & "." & lcResourceName, poRefType.Assembly)
            loRes.IgnoreCase = True
            lcResult = loRes.GetString(pcMsgId, loCult)
        Catch ex As System.Resources.MissingManifestResourceException
            lcResult = pcMsgId.Trim & " not found on resources!"
        Catch ex As Exception
            lcResult = "[Error for MsgId=" & pcMsgId.Trim & "] - " & ex.Message
        End Try

        Return (lcResult)

    End Function

    ''' <summary>
    ''' Wraps R_GetMessage into an R_Error carrying the id and the text. Because R_GetMessage
    ''' already turns lookup failures into text, the catch here mainly covers construction of the
    ''' R_Error itself.
    ''' </summary>
    Public Shared Function R_GetError(ByVal poRefType As Type, ByVal pcMsgId As String, Optional ByVal poCulture As System.Globalization.CultureInfo = Nothing, Optional ByVal pcResourceName As String = "") As R_Common.R_Error
        Dim loErr As R_Common.R_Error

        Try
            Dim lcMessage As String = R_GetMessage(poRefType, pcMsgId, poCulture, pcResourceName)
            loErr = New R_Common.R_Error(pcMsgId, lcMessage)
        Catch ex As Exception
            loErr = New R_Common.R_Error(pcMsgId, "[Error for MsgId=" & pcMsgId.Trim & "] - " & ex.Message)
        End Try

        Return loErr
    End Function

    ''' <summary>
    ''' Same as R_GetError, but produces an R_ErrorDetail with the same id and text pair.
    ''' </summary>
    Public Shared Function R_GetErrorDetail(ByVal poRefType As Type, ByVal pcMsgId As String, Optional ByVal poCulture As System.Globalization.CultureInfo = Nothing, Optional ByVal pcResourceName As String = "") As R_Common.R_ErrorDetail
        Dim loErrDet As R_Common.R_ErrorDetail

        Try
            Dim lcMessage As String = R_GetMessage(poRefType, pcMsgId, poCulture, pcResourceName)
            loErrDet = New R_Common.R_ErrorDetail(pcMsgId, lcMessage)
        Catch ex As Exception
            loErrDet = New R_Common.R_ErrorDetail(pcMsgId, "[Error for MsgId=" & pcMsgId.Trim & "] - " & ex.Message)
        End Try

        Return loErrDet
    End Function
#End Region

#Region "DateTime initialization"
    ''' <summary>
    ''' Sentinel date (1 January 1800, midnight) that stands for "no date". A new value is built on
    ''' each call, but all such values compare equal.
    ''' </summary>
    Public Shared Function Const_NothingDate() As DateTime
        Dim ldNothingDate As DateTime = New DateTime(1800, 1, 1)
        Return ldNothingDate
    End Function
    Public Shared Function R_IsNullDate(ByVal pdDate As Date?) As Boolean
        Dim llRtn As Boolean = False

        ' The comparison includes the time part: 1800-01-01 00:00 counts as null, but 1800-01-01
        ' 08:00 does not. A Nothing argument short-circuits before the comparison.
        If pdDate.HasValue = False OrElse pdDate = Const_NothingDate() Then
            llRtn = True
        End If

        Return llRtn
    End Function
#End Region

#Region "Object into DataTable"
    ''' <summary>
    ''' Returns True for closed Nullable types such as Integer? and False for Integer, String or
    ''' other generics such as List(Of T).
    ''' </summary>
    Private Shared Function IsNullableType(myType As Type) As Boolean
        Return myType.IsGenericType AndAlso myType.GetGenericTypeDefinition() Is GetType(Nullable(Of ))
    End Function

    ''' <summary>
    ''' Turns a list of T into a DataTable whose schema comes from R_Createtable with the same
    ''' mapping, so the column names used below always exist. Mapping keys are property names,
    ''' matched after trimming and without regard to case, and values are column names. For example,
    ''' {"CustName" → "CUSTOMER_NAME"} puts CustName in column CUSTOMER_NAME. Unmapped properties
    ''' keep their own names.
    ''' </summary>
    Public Shared Function R_ConvertTo(Of T)(ByVal poList As IList(Of T), Optional ByVal plAcceptChanges As Boolean = True, Optional ByVal poMapping As Dictionary(Of String, String) = Nothing) As DataTable
        Dim loTable As DataTable = R_Createtable(Of T)(poMapping)
        Dim loType As Type = GetType(T)
        Dim loProperties As ComponentModel.PropertyDescriptorCollection = TypeDescriptor.GetProperties(loType)

        Dim lcColName As String

        For Each loItm As T In poList

            Dim loRow As DataRow = loTable.NewRow()
            For Each loProp As PropertyDescriptor In loProperties
                lcColName = ""
                If Not poMapping Is Nothing Then
                    lcColName = (From lcKey In poMapping Where lcKey.Key.Trim.Equals(loProp.Name.Trim, StringComparison.InvariantCultureIgnoreCase) Select lcKey.Value).FirstOrDefault
                End If

                If String.IsNullOrEmpty(lcColName) = True Then lcColName = loProp.Name

                ' Nothing, including a Nullable without a value, is stored as DBNull, since a
                ' DataRow cannot hold Nothing for a typed column.
                If loProp.GetValue(loItm) Is Nothing Then
                    loRow(lcColName) = DBNull.Value
                Else
                    If (IsNullableType(loProp.PropertyType)) Then
                        ' A boxed Nullable with a value is already its underlying type. ChangeType
                        ' keeps the value aligned with the underlying-type column made in
                        ' R_Createtable.
                        loRow(lcColName) = Convert.ChangeType(loProp.GetValue(loItm), Nullable.GetUnderlyingType(loProp.PropertyType))
                    Else
                        loRow(lcColName) = loProp.GetValue(loItm)
                    End If
                End If
            Next
            loTable.Rows.Add(loRow)
        Next
        If loTable.Rows.Count > 0 Then
            ' AcceptChanges marks every row Unchanged instead of Added. Pass False when the rows
            ' must later be inserted through a data adapter that looks at the row state.
            If plAcceptChanges = True Then loTable.AcceptChanges()
        End If

        Return loTable
    End Function
    ''' <summary>
    ''' Builds an empty table named after T, with one column per TypeDescriptor property, named
    ''' through the same mapping rule as R_ConvertTo. Nullable properties become columns of their
    ''' underlying type, because DataColumn does not accept Nullable types. Two properties that map
    ''' to the same column name make Columns.Add throw a duplicate-name error.
    ''' </summary>
    Public Shared Function R_Createtable(Of T)(Optional ByVal poMapping As Dictionary(Of String, String) = Nothing) As DataTable
        Dim loType As Type = GetType(T)
        Dim loTable As New DataTable(loType.Name)
        Dim loProperties As ComponentModel.PropertyDescriptorCollection = TypeDescriptor.GetProperties(loType)
        Dim lcColName As String

        For Each loProp As PropertyDescriptor In loProperties
            lcColName = ""
            If Not poMapping Is Nothing Then
                lcColName = (From lcKey In poMapping Where lcKey.Key.Trim.Equals(loProp.Name.Trim, StringComparison.InvariantCultureIgnoreCase) Select lcKey.Value).FirstOrDefault
            End If
            If String.IsNullOrEmpty(lcColName) = True Then lcColName = loProp.Name
            loTable.Columns.Add(lcColName, If(IsNullableType(loProp.PropertyType), Nullable.GetUnderlyingType(loProp.PropertyType), loProp.PropertyType))
        Next
        Return loTable
    End Function
#End Region
#Region "Mapping Collection, object to Object"
    ''' <summary>
    ''' Converts each element with the non-generic R_ConvertObjectToObject and returns a List(Of
    ''' Object) of the same length and order. A Nothing element throws from GetType inside that
    ''' call.
    ''' </summary>
    Public Shared Function R_ConvertCollectionToCollection(ByVal poList As IList, ByVal poTargetType As Type) As IList
        Dim loRtn As New List(Of Object)
        For Each loObj In poList
            loRtn.Add(R_ConvertObjectToObject(loObj, poTargetType))
        Next
        Return loRtn
    End Function
    ''' <summary>
    ''' Creates a poTargetType instance, which needs a public parameterless constructor. It copies
    ''' each property of the source's runtime type into the target property of the same name,
    ''' matched case-sensitively. No value conversion is done.
    ''' </summary>
    Public Shared Function R_ConvertObjectToObject(ByVal poPar As Object, ByVal poTargetType As Type) As Object
        Dim loTgt As Object
        Dim loType As Type = poPar.GetType()
        Dim loProperties As ComponentModel.PropertyDescriptorCollection = TypeDescriptor.GetProperties(loType)
        loTgt = Activator.CreateInstance(poTargetType)
        For Each loProp As PropertyDescriptor In loProperties
            ' A missing target property (GetProperty returns Nothing), a read-only one, or a type
            ' mismatch throws here and is swallowed. That property simply keeps the target's
            ' default value.
            Try
                Dim loPropInfo As Reflection.PropertyInfo = loTgt.GetType().GetProperty(loProp.Name)
                Dim loValue As Object = loProp.GetValue(poPar)
                loPropInfo.SetValue(loTgt, loValue, Nothing)
            Catch ex As Exception

            End Try
        Next
        Return loTgt
    End Function

    ''' <summary>
    ''' Generic counterpart that returns a typed List(Of T). Each element goes through
    ''' R_ConvertObjectToObject(Of T).
    ''' </summary>
    Public Shared Function R_ConvertCollectionToCollection(Of T)(ByVal poList As IList) As IList(Of T)
        Dim loRtn As New List(Of T)
        For Each loObj In poList
            loRtn.Add(R_ConvertObjectToObject(Of T)(loObj))
        Next
        Return loRtn
    End Function
    ''' <summary>
    ''' Reads the properties of poPar's runtime type, so members of a derived type are copied as
    ''' well. Unmatched or incompatible properties are skipped through the empty catch.
    ''' </summary>
    Public Shared Function R_ConvertObjectToObject(Of T)(ByVal poPar As Object) As T
        Dim loTgt As T
        Dim loType As Type = poPar.GetType()
        Dim loProperties As ComponentModel.PropertyDescriptorCollection = TypeDescriptor.GetProperties(loType)
        loTgt = Activator.CreateInstance(Of T)()
        For Each loProp As PropertyDescriptor In loProperties
            Try
                Dim loPropInfo As Reflection.PropertyInfo = loTgt.GetType().GetProperty(loProp.Name)
                Dim loValue As Object = loProp.GetValue(poPar)
                loPropInfo.SetValue(loTgt, loValue, Nothing)
            Catch ex As Exception

            End Try
        Next
        Return loTgt
    End Function

    ''' <summary>
    ''' Strongly typed source and target lists. Each element is converted by
    ''' R_ConvertObjectToObject(Of F, T), preserving order.
    ''' </summary>
    Public Shared Function R_ConvertCollectionToCollection(Of F, T)(ByVal poList As IList(Of F)) As IList(Of T)
        Dim loRtn As New List(Of T)
        For Each loObj As F In poList
            loRtn.Add(R_ConvertObjectToObject(Of F, T)(loObj))
        Next
        Return loRtn
    End Function
    ''' <summary>
    ''' Unlike the Of T overload, this reads only the properties described for the static type F.
    ''' Extra properties of a derived runtime type are not copied.
    ''' </summary>
    Public Shared Function R_ConvertObjectToObject(Of F, T)(ByVal poPar As F) As T
        Dim loTgt As T
        Dim loType As Type = GetType(F)
        Dim loProperties As ComponentModel.PropertyDescriptorCollection = TypeDescriptor.GetProperties(loType)
        loTgt = Activator.CreateInstance(Of T)()
        For Each loProp As PropertyDescriptor In loProperties
            Try
                Dim loPropInfo As Reflection.PropertyInfo = loTgt.GetType().GetProperty(loProp.Name)
                Dim loValue As Object = loProp.GetValue(poPar)
                loPropInfo.SetValue(loTgt, loValue, Nothing)
            Catch ex As Exception

            End Try
        Next
        Return loTgt
    End Function

    ''' <summary>
    ''' Copies each source property into the target property whose name is
    ''' String.Format(pcTargetFormat, sourceName). With "{0}_New", Code goes to Code_New. Missing
    ''' target properties are skipped by the Nothing check, and Nothing source values are skipped,
    ''' so the target's default stays. A format without {0} sends every property to one name, and
    ''' the last non-null value written wins.
    ''' </summary>
    Public Shared Function R_MapObjectToObject(Of F, T)(ByVal poPar As F, ByVal pcTargetFormat As String) As T
        Dim loTgt As T
        Dim loType As Type = GetType(F)
        Dim loProperties As ComponentModel.PropertyDescriptorCollection = TypeDescriptor.GetProperties(loType)
        loTgt = Activator.CreateInstance(Of T)()
        For Each loProp As PropertyDescriptor In loProperties
            Try
                ' =========== CONTOH KASUS ============
                ' T1.TR_Order => Class
                ' Property .Order_Code
                ' T2.TR_OrderHeader => Class
                ' Property .OrderHeader_Code
                ' pcTargetFormat = "{0}Header"
                ' SELECTED PROPERTY - .Order_Code
                ' NextProperty = string.Format(pcTargetFormat, .Order_Code)
                ' restults => .OrderHeader_Code
                Dim loPropInfo As Reflection.PropertyInfo = loTgt.GetType().GetProperty(String.Format(pcTargetFormat, loProp.Name))
                If loPropInfo IsNot Nothing Then
                    Dim loValue As Object = loProp.GetValue(poPar)
                    If loValue IsNot Nothing Then
                        loPropInfo.SetValue(loTgt, loValue, Nothing)
                    End If
                End If
            Catch ex As Exception

            End Try
        Next
        Return loTgt
    End Function
#End Region
#Region "Mapping DataTable, Row into a Collection Object"
    ''' <summary>
    ''' Maps each DataRow to a new T, assigning only properties whose name exactly matches a column
    ''' (List.Contains is case-sensitive) and whose cell is not DBNull. Values are assigned without
    ''' conversion. A column of a different type, such as Decimal into Double, throws out of PLINQ
    ''' wrapped in an AggregateException. A Nothing table returns Nothing, not an empty list.
    ''' </summary>
    Public Shared Function R_ConvertTo(Of T)(ByVal poTable As DataTable) As IList(Of T)
        Dim loTgtList As IList(Of T) = Nothing
        If Not poTable Is Nothing Then
            Dim lcColumnsName As List(Of String) = (From col As DataColumn In poTable.Columns.Cast(Of DataColumn)()).Select(Function(c) c.ColumnName).ToList()
            Dim loTgtProperties As Reflection.PropertyInfo() = GetType(T).GetProperties()
            ' Rows are processed in parallel, and AsOrdered keeps the output in the same order as
            ' the table rows.
            loTgtList = poTable.AsEnumerable.AsParallel.AsOrdered.Select(Function(loRow As DataRow)
                                                                             Dim loTgtItem As T = Activator.CreateInstance(Of T)()
                                                                             For Each objProperty As Reflection.PropertyInfo In loTgtProperties.Where(Function(x) lcColumnsName.Contains(x.Name) AndAlso loRow(x.Name) IsNot DBNull.Value)
                                                                                 objProperty.SetValue(loTgtItem, loRow(objProperty.Name), Nothing)
                                                                             Next
                                                                             Return loTgtItem
                                                                         End Function).ToList()
        End If
        Return loTgtList
    End Function
    ''' <summary>
    ''' Same mapping for a list of rows. The column list is taken from the first row's table, so all
    ''' rows are expected to share that schema. A Nothing or empty list returns Nothing.
    ''' </summary>
    Public Shared Function R_ConvertTo(Of T)(ByVal poRows As IList(Of DataRow)) As IList(Of T)
        Dim loTgtList As IList(Of T) = Nothing
        If Not poRows Is Nothing Then
            If poRows.Count > 0 Then
                Dim lcColumnsName As List(Of String) = (From col As DataColumn In poRows(0).Table.Columns.Cast(Of DataColumn)()).Select(Function(c) c.ColumnName).ToList()
                Dim loTgtProperties As Reflection.PropertyInfo() = GetType(T).GetProperties()

                loTgtList = poRows.AsParallel.AsOrdered.Select(Function(loRow As DataRow)
                                                         Dim loTgtItem As T = Activator.CreateInstance(Of T)()
                                                         For Each TgtProperty As Reflection.PropertyInfo In loTgtProperties.Where(Function(x) lcColumnsName.Contains(x.Name) AndAlso loRow(x.Name) IsNot DBNull.Value)
                                                             TgtProperty.SetValue(loTgtItem, loRow(TgtProperty.Name), Nothing)
                                                         Next
                                                         Return loTgtItem
                                                     End Function).ToList()

            End If
        End If
        Return loTgtList
    End Function
    ''' <summary>
    ''' Builds one T from a row, matching columns to properties without regard to case. Each column
    ''' is assigned in its own Try, so a DBNull cell or a type mismatch leaves that property at its
    ''' default. A Nothing row returns GetDefault(Of T).
    ''' </summary>
    Private Shared Function R_CreateItem(Of T)(ByVal poRow As DataRow) As T
        Dim loTgtItem As T
        loTgtItem = GetDefault(Of T)()
        If Not poRow Is Nothing Then
            loTgtItem = Activator.CreateInstance(Of T)()
            For Each column As DataColumn In poRow.Table.Columns
                Try
                    For Each loTgtProperty As Reflection.PropertyInfo In loTgtItem.GetType.GetProperties 'get property
                        If loTgtProperty.Name.Equals(column.ColumnName, StringComparison.InvariantCultureIgnoreCase) Then
                            loTgtProperty.SetValue(loTgtItem, poRow(column.ColumnName), Nothing)
                            Exit For 'we found what we were searching for; so now let's exit the loop
                        End If
                    Next
                Catch ex As Exception
                End Try
            Next
        End If
        Return loTgtItem
    End Function
    ''' <summary>
    ''' Gives Nothing for reference types and the zero value for value types.
    ''' </summary>
    Private Shared Function GetDefault(Of T)() As T
        Return CType(Nothing, T)
    End Function
#End Region
#Region "Combine Array Of Byte"
    ''' <summary>
    ''' Appends the second array to the first, so {1,2} and {3} give {1,2,3}. When the first array
    ''' is Nothing, the second is returned as the same instance, which may itself be Nothing. A
    ''' Nothing second array with a non-null first one makes Concat throw.
    ''' </summary>
    Public Shared Function R_CombineArray(ByVal poByteArray1() As Byte, ByVal poByteArray2() As Byte) As Byte()
        If poByteArray1 Is Nothing Then
            Return poByteArray2
        End If

        Return poByteArray1.Concat(poByteArray2).ToArray
    End Function
#End Region
#Region "Get Serialized Object into chunk of @Byte"
    ''' <summary>
    ''' Binary-serializes the whole list once, then splits the bytes through the Slices extension
    ''' using piChunkSize and returns the pieces in order. R_CombineData rebuilds the list from
    ''' them. A Nothing list gives an empty result.
    ''' </summary>
    Public Shared Function R_GetChunkData(Of T)(ByVal poList As List(Of T), ByVal piChunkSize As Integer) As IList(Of Byte())
        Dim loResult As New List(Of Byte())
        Dim lnData As Byte()

        If Not poList Is Nothing Then
            lnData = R_Utility.Serialize(poList)
            For Each lnBuffer As Byte() In lnData.Slices(piChunkSize, False)
                loResult.Add(lnBuffer)
            Next
        End If
        Return loResult
    End Function
#End Region
#Region "Combine chunk of byte into array off @Byte"
    ''' <summary>
    ''' Reassembles pieces from R_GetChunkData, which must arrive in their original order. It stops
    ''' at the first Nothing piece and ignores everything after it. The bytes are concatenated and
    ''' binary-deserialized. No pieces give an empty list. Any failure is collected into an
    ''' R_Exception and raised through ThrowExceptionIfErrors.
    ''' </summary>
    Public Shared Function R_CombineData(Of T)(ByVal poByte As IEnumerable(Of Byte())) As IList(Of T)
        Dim loBytes As New List(Of Byte())
        Dim loList As New List(Of T)
        Dim loErr As New R_Exception

        Try
            For Each lnByte In poByte
                If lnByte IsNot Nothing Then
                    loBytes.Add(lnByte)
                Else
                    Exit For
                End If
            Next

            If loBytes.Count > 0 Then
                loList = Deserialize(loBytes.SelectMany(Function(x) x).ToArray)
            End If
        Catch ex As Exception
            loErr.Add(ex)
        End Try

        loErr.ThrowExceptionIfErrors()

        Return loList
    End Function

#End Region
#Region "encrypt and decrypt utilities"
    ''' <summary>
    ''' Rijndael encryption through R_Common.Encryption.Symmetric with hex output. The key is
    ''' trimmed and uppercased, so "abc" and " ABC " give the same ciphertext, and Decrypt applies
    ''' the same normalization. The data is trimmed first, so surrounding whitespace does not
    ''' survive a round trip. Any error becomes a generic exception without the original detail.
    ''' </summary>
    Public Shared Function Encrypt(ByVal pcData As String, ByVal pcKey As String) As String
        Dim lcEncryptedData As String = ""

        Try
            Dim loCrypt As New Encryption.Symmetric(R_Common.Encryption.Symmetric.Provider.[Rijndael], True)
            Dim loKey As Encryption.Data = New R_Common.Encryption.Data(pcKey.Trim.ToUpper)
            Dim loEncryptedData As Encryption.Data = loCrypt.Encrypt(New R_Common.Encryption.Data(pcData.Trim), loKey)

            lcEncryptedData = loEncryptedData.ToHex
            Return lcEncryptedData
        Catch ex As Exception
            Throw New Exception("Encrypt process Fail")
        End Try
    End Function

    Public Shared Function EncryptPbkdf2(ByVal pcData As String, ByVal pcKey As String) As String
        Dim lcEncryptedData As String = ""

        Try
            ' The same fixed 8-byte salt is used in DecryptPbkdf2. Both sides therefore derive an
            ' identical 32-byte key from the same password.
            Dim lnSaltKey() As Byte = {&H1, &H2, &H3, &H4, &H5, &H6, &H7, &H8}
            ' Rfc2898DeriveBytes is PBKDF2 with HMAC-SHA1 and its default iteration count. Unlike
            ' Encrypt, the password is trimmed but not uppercased, so ciphertexts from Encrypt and
            ' EncryptPbkdf2 are not interchangeable.
            Dim loKDF As New System.Security.Cryptography.Rfc2898DeriveBytes(pcKey.Trim, lnSaltKey)
            Dim lnKey() As Byte = loKDF.GetBytes(32) 'use 16 bytes for 128 bit, 32 bytes for 256 bit

            Dim loCrypt As New R_Common.Encryption.Symmetric(R_Common.Encryption.Symmetric.Provider.Rijndael, True)
            Dim loKey As R_Common.Encryption.Data = New R_Common.Encryption.Data(lnKey)
            Dim loEncryptedData As R_Common.Encryption.Data = loCrypt.Encrypt(New R_Common.Encryption.Data(pcData.Trim), loKey)

            lcEncryptedData = loEncryptedData.ToHex
            Return lcEncryptedData
        Catch ex As Exception
            Throw New Exception("Encrypt process Fail")
        End Try
    End Function

    ''' <summary>
    ''' Reverses EncryptPbkdf2. It derives the same 256-bit key from the trimmed password and fixed
    ''' salt, reads pcData as hex, and returns the decrypted text. A wrong key or malformed hex
    ''' surfaces only as "Decrypt process Fail".
    ''' </summary>
    Public Shared Function DecryptPbkdf2(ByVal pcData As String, ByVal pcKey As String) As String
        Dim lcDecryptedData As String = ""

        Try
            Dim lnSaltKey() As Byte = {&H1, &H2, &H3, &H4, &H5, &H6, &H7, &H8}
            Dim loKDF As New System.Security.Cryptography.Rfc2898DeriveBytes(pcKey.Trim, lnSaltKey)
            Dim lnKey() As Byte = loKDF.GetBytes(32)

            Dim loCrypt As New R_Common.Encryption.Symmetric(R_Common.Encryption.Symmetric.Provider.[Rijndael], True)
            Dim loKey As New R_Common.Encryption.Data(lnKey)
            Dim loEncryptData As New R_Common.Encryption.Data
            loEncryptData.Hex = pcData.Trim

            Dim loDecryptedData As R_Common.Encryption.Data = loCrypt.Decrypt(loEncryptData, loKey)
            lcDecryptedData = loDecryptedData.ToString
            Return lcDecryptedData
        Catch ex As Exception
            Throw New Exception("Decrypt process Fail")
        End Try
    End Function
    ''' <summary>
    ''' Reverses Encrypt using the trimmed, uppercased key. It is also used by _GetProperBehavior
    ''' for the embedded constants and for the stored identifier.
    ''' </summary>
    Public Shared Function Decrypt(ByVal pcData As String, ByVal pcKey As String) As String
        Dim lcDecryptedData As String = ""

        Try
            Dim loCrypt As New R_Common.Encryption.Symmetric(R_Common.Encryption.Symmetric.Provider.[Rijndael], True)
            Dim loKey As New R_Common.Encryption.Data(pcKey.Trim.ToUpper)
            Dim loEncryptData As New R_Common.Encryption.Data
            loEncryptData.Hex = pcData.Trim
            Dim loDecryptedData As R_Common.Encryption.Data = loCrypt.Decrypt(loEncryptData, loKey)

            lcDecryptedData = loDecryptedData.ToString
            Return lcDecryptedData
        Catch ex As Exception
            Throw New Exception("Decrypt process Fail")
        End Try
    End Function

    ''' <summary>
    ''' Computes an MD5 hash through R_Common.Encryption.Hash.Calculate, keyed with pcSaltKey plus a
    ''' fixed suffix, and returns it as hex. Errors are only collected into the local R_Exception
    ''' and never raised, so a failure returns String.Empty.
    ''' </summary>
    Public Shared Function HashPassword(ByVal pcHexCode As String, ByVal pcSaltKey As String) As String
        ''get the password
        Dim lcHash As String = String.Empty
        Dim loErr As New R_Exception
        Dim loHash As New Encryption.Hash(R_Common.Encryption.Hash.Provider.MD5)
        Dim loKey As Encryption.Data
        Dim loValue As Encryption.Data

        Try
            loValue = New R_Common.Encryption.Data(pcHexCode)
            loKey = New R_Common.Encryption.Data(pcSaltKey & "<PASSWORD_SALT_SUFFIX>")
            Dim loValueHash As Encryption.Data = loHash.Calculate(loValue, loKey)
            lcHash = loValueHash.ToHex
        Catch ex As Exception
            loErr.Add(ex)
        End Try

        Return (lcHash)
    End Function

#End Region
#Region "Object to XML and vice versa"
    ''' <summary>
    ''' Serializes an object with XmlSerializer for its runtime type, reloads the stream into an
    ''' XmlDocument and returns its InnerXml. The stream must be rewound before Load, or nothing
    ''' would be read. Any failure, including a Nothing argument, returns "".
    ''' </summary>
    Public Shared Function ObjectToXML(ByVal poObject As Object) As String
        Dim lcRtn As String = ""
        Dim loDoc As Xml.XmlDocument
        Dim loSerializer As Xml.Serialization.XmlSerializer
        Try
            loDoc = New Xml.XmlDocument()
            loSerializer = New Xml.Serialization.XmlSerializer(poObject.GetType)
            Using lcStream As New MemoryStream()
                loSerializer.Serialize(lcStream, poObject)
                lcStream.Position = 0
                loDoc.Load(lcStream)
            End Using
            lcRtn = loDoc.InnerXml
        Catch ex As Exception
            lcRtn = ""
        Finally
            loDoc = Nothing
            loSerializer = Nothing
        End Try
        Return lcRtn
    End Function

    <Obsolete("This method is deprecated, Use XMLToObject(of T) instead")>
    Public Shared Function XMLToObject(ByVal pcString As String, poObject As Object) As Object
        Dim loRtn As Object = Nothing
        Dim loObjectReader As Xml.Serialization.XmlSerializer
        Try
            loObjectReader = New Xml.Serialization.XmlSerializer(poObject.GetType)
            loRtn = loObjectReader.Deserialize(New StringReader(pcString))
        Catch ex As Exception
            loRtn = Nothing
        Finally
            loObjectReader = Nothing
        End Try

        Return loRtn
    End Function

    ''' <summary>
    ''' Deserializes pcString as T. On failure the result is Nothing, which gives the zero value
    ''' when T is a value type, so callers cannot tell that case apart from a real zero.
    ''' </summary>
    Public Shared Function XMLToObject(Of T)(ByVal pcString As String) As T 'No Object
        Dim loRtn As T = Nothing
        Dim loObjectReader As Xml.Serialization.XmlSerializer
        Try
            loObjectReader = New Xml.Serialization.XmlSerializer(GetType(T))
            loRtn = loObjectReader.Deserialize(New StringReader(pcString))
        Catch ex As Exception
            loRtn = Nothing
        Finally
            loObjectReader = Nothing
        End Try

        Return loRtn
    End Function

#End Region
#Region "serialize and deserialize object and clone object"
    ''' <summary>
    ''' BinaryFormatter serialization. Every type in the object graph must be marked Serializable,
    ''' or Serialize throws.
    ''' </summary>
    Public Shared Function Serialize(ByVal Obj As Object) As Byte()
        Dim MS As New MemoryStream
        Dim BF As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
        BF.Serialize(MS, Obj)
        Return MS.ToArray
    End Function

    ''' <summary>
    ''' Inverse of Serialize. It returns an Object that callers cast to the type they expect.
    ''' </summary>
    Public Shared Function Deserialize(ByVal SerializedData As Byte()) As Object
        Dim MS As New MemoryStream(SerializedData)
        Dim BF As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Return BF.Deserialize(MS)
    End Function

    ''' <summary>
    ''' Deep copy by a binary round trip in one stream. The Seek is needed because the position sits
    ''' at the end after writing, and Deserialize would otherwise find no data.
    ''' </summary>
    Public Shared Function Clone(ByVal poObject As Object) As Object
        Using lcStream As New System.IO.MemoryStream
            Dim loFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            loFormatter.Serialize(lcStream, poObject)
            lcStream.Seek(0, SeekOrigin.Begin)
            Return loFormatter.Deserialize(lcStream)
        End Using
    End Function
#End Region

#Region "convert file to array of byte and vice versa"

    ''' <summary>
    ''' Writes the bytes to pcFile, deleting any existing file first. Any failure, including a
    ''' Nothing array or a missing folder, is replaced by a generic exception. The stream is closed
    ''' in every case.
    ''' </summary>
    Public Shared Sub ConvertByteToFile(ByVal pcFile As String, ByVal pbData() As Byte)
        Dim loFS As FileStream = Nothing

        Try
            If My.Computer.FileSystem.FileExists(pcFile) Then
                My.Computer.FileSystem.DeleteFile(pcFile)
            End If
            loFS = New FileStream(pcFile, FileMode.Create)
            loFS.Write(pbData, 0, pbData.Length)
        Catch ex As Exception
            Throw New Exception("Convert Byte To File Fail")
        Finally
            If loFS IsNot Nothing Then loFS.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Reads the whole file into a buffer sized to its length; an empty file gives a zero-length
    ''' array. CInt limits the size to what fits in an Integer, so a larger file throws an overflow
    ''' error.
    ''' </summary>
    Public Shared Function GetByteFromFile(ByVal pcFile As String) As Byte()
        Dim lbyRtn() As Byte

        Dim loFS As FileStream = Nothing
        Dim loBR As BinaryReader = Nothing

        Try
            loFS = New FileStream(pcFile, FileMode.Open)
            loBR = New BinaryReader(loFS)
            ReDim lbyRtn(CInt(loFS.Length - 1))
            loBR.Read(lbyRtn, 0, Convert.ToInt32(loFS.Length))
        Catch ex As Exception
            Throw ex
        Finally
            If loBR IsNot Nothing Then loBR.Close()
            If loFS IsNot Nothing Then loFS.Close()
        End Try

        'return the buffer of binary data
        Return lbyRtn
    End Function

#End Region

#Region "Validation Utility"
    ''' <summary>
    ''' Returns an ArrayList, typed as Object, holding the names of the printers installed on the
    ''' machine, in the order the framework enumerates them.
    ''' </summary>
    Public Shared Function R_GetInstalledPrinter() As Object
        Dim loResult As New ArrayList

        ' Add list of installed printers found.
        For Each loRtn In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            loResult.Add(loRtn)
        Next

        Return loResult
    End Function
    ''' <summary>
    ''' Counts the characters of the trimmed text whose code falls between 0 and 255 and compares
    ''' that with the trimmed length. So "café" gives True, "€" (code 8364) gives False, and an
    ''' empty or all-space string gives True. A Nothing argument throws from Trim.
    ''' </summary>
    Public Shared Function R_IsAscii(ByVal pcText As String) As Boolean
        Dim lcResult As String = pcText.Trim
        Return (lcResult.Where(Function(x) x >= ChrW(0) AndAlso x <= ChrW(255)).Count() = pcText.Trim().Count())
    End Function
#End Region

#End Region

End Class
