' Reads WCF settings from the application configuration: service base URLs from appSettings,
' runtime service and endpoint behaviors built from named behavior entries, and a basicHttp
' binding chosen by an attribute on a type. The behaviors section is loaded on first use and kept
' in a shared field, and so is the default service URL. Changes made to the file after that are
' not seen by these members within the process.
Imports System.ServiceModel
Imports System.ServiceModel.Configuration
Imports System.ServiceModel.Description
Imports System.Configuration

Public Class R_WCFUtility
    Private Const _DefaultServiceConfigName As String = "WCF_DEFAULT_SERVICE_URL"
    Private Const _RegularBindingConfigName As String = "RegularBinding"
    Private Const _StreamingBindingConfigName As String = "StreamingBinding"
    Private Const _EndPointBehaviorConfigName As String = "DefaultEndPointBehavior"
    Private Const _ServiceBehaviorConfigName As String = "DefaultServiceBehavior"

    ''' <summary>
    ''' Filled only when the default key is resolved successfully; while empty, the default key is
    ''' read from configuration again.
    ''' </summary>
    Private Shared _DefaultServiceUrl As String = Nothing
    Private Shared loBehaviorSection As BehaviorsSection = Nothing

    Public Shared Function R_GetWCFServiceUrl(Optional pcServiceName As String = _DefaultServiceConfigName) As String
        Dim lcResult As String = ""
        Try
            ' The comparison ignores case, so any casing of the default key uses and fills the
            ' same cache.
            If (pcServiceName.Equals(_DefaultServiceConfigName, StringComparison.InvariantCultureIgnoreCase)) Then
                If (Not String.IsNullOrEmpty(_DefaultServiceUrl)) Then
                    lcResult = _DefaultServiceUrl
                    Exit Try
                End If
            End If

            ' A missing key gives Nothing, and Trim then throws; the Catch turns that into an
            ' empty result.
            lcResult = ConfigurationManager.AppSettings(pcServiceName.Trim()).Trim()
            ' Forces exactly one trailing slash check: "abc" becomes "abc/", while "abc/" stays
            ' unchanged.
            lcResult += IIf(Right(lcResult, 1) = "/", "", "/")
            If (pcServiceName.Equals(_DefaultServiceConfigName, StringComparison.InvariantCultureIgnoreCase)) Then
                ' Only a successfully read default URL is cached, so a failure is retried on the
                ' next call.
                _DefaultServiceUrl = lcResult
            End If
        Catch ex As Exception
            ' Every failure, including a null name or a missing key, is reported as an empty
            ' string rather than an exception.
            lcResult = ""
        End Try
        Return lcResult
    End Function

#Region "For configuration"
    ''' <summary>
    ''' Opens the current AppDomain's configuration file as a mapped exe configuration so
    ''' system.serviceModel can be read as typed section groups. If that group is absent, TryCast
    ''' yields Nothing and the next line throws to the caller.
    ''' </summary>
    Private Shared Sub _InitSection()
        Dim lcConfigFile As String = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile
        Dim loMap As New ExeConfigurationFileMap
        loMap.ExeConfigFilename = lcConfigFile

        Dim loConfig As System.Configuration.Configuration = ConfigurationManager.OpenMappedExeConfiguration(loMap, ConfigurationUserLevel.None)
        Dim loServiceGroup As ServiceModelSectionGroup = TryCast(loConfig.SectionGroups("system.serviceModel"), ServiceModelSectionGroup)
        loBehaviorSection = loServiceGroup.Sections("behaviors")
    End Sub

    ''' <summary>
    ''' Turns each extension element of the named serviceBehaviors entry into a runtime behavior.
    ''' Elements without a CreateBehavior method, or whose result is not an IServiceBehavior, are
    ''' skipped.
    ''' </summary>
    Public Shared Function _GetServiceBehavior(Optional pcName As String = _ServiceBehaviorConfigName) As List(Of IServiceBehavior)
        Dim loResult As New List(Of IServiceBehavior)
        If (loBehaviorSection Is Nothing) Then
            _InitSection()
        End If
        Dim loBehavior As ServiceBehaviorElement
        loBehavior = loBehaviorSection.ServiceBehaviors.Item(pcName)
        For Each loBehaviorElement In loBehavior
            Dim loBehaviorElementType As Type = loBehaviorElement.[GetType]()
            ' CreateBehavior is a protected member of BehaviorExtensionElement, so it can only be
            ' reached through reflection with NonPublic and Instance flags.
            Dim loMethod As System.Reflection.MethodInfo = loBehaviorElementType.GetMethod("CreateBehavior", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance)
            If (loMethod IsNot Nothing) Then
                Dim loItem As IServiceBehavior
                loItem = TryCast(loMethod.Invoke(loBehaviorElement, Nothing), IServiceBehavior)
                If (loItem IsNot Nothing) Then
                    loResult.Add(loItem)
                End If
            End If
        Next
        Return loResult
    End Function

    ''' <summary>
    ''' Mirrors _GetServiceBehavior for the named endpointBehaviors entry, keeping only results that
    ''' implement IEndpointBehavior.
    ''' </summary>
    Public Shared Function _GetEndPointBehavior(Optional pcName As String = _EndPointBehaviorConfigName) As List(Of IEndpointBehavior)
        Dim loResult As New List(Of IEndpointBehavior)
        If (loBehaviorSection Is Nothing) Then
            _InitSection()
        End If

        Dim loBehavior As EndpointBehaviorElement
        loBehavior = loBehaviorSection.EndpointBehaviors(pcName)
        For Each loBehaviorElement In loBehavior
            Dim loBehaviorElementType As Type = loBehaviorElement.[GetType]()
            Dim loMethod As System.Reflection.MethodInfo = loBehaviorElementType.GetMethod("CreateBehavior", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance)
            If (loMethod IsNot Nothing) Then
                Dim loItem As IEndpointBehavior = TryCast(loMethod.Invoke(loBehaviorElement, Nothing), IEndpointBehavior)
                If (loItem IsNot Nothing) Then
                    loResult.Add(loItem)
                End If
            End If
        Next
        Return loResult
    End Function
#End Region

    Public Shared Function _GetBinding(poType As Type) As Channels.Binding
        Dim loResult As Channels.Binding = Nothing
        Dim lcBindingName As String = _RegularBindingConfigName
        ' Inherited attributes count because True is passed. More than one R_BindingModeAttribute
        ' makes SingleOrDefault throw.
        Dim loBindingAttribute = DirectCast(poType.GetCustomAttributes(GetType(R_BindingModeAttribute), True).SingleOrDefault(), R_BindingModeAttribute)
        If (loBindingAttribute IsNot Nothing) Then
            ' With no attribute, or a mode other than these two, the regular binding name is kept.
            Select Case loBindingAttribute.BindingMode
                Case eBindingMode.Regular
                    lcBindingName = _RegularBindingConfigName
                Case eBindingMode.Streaming
                    lcBindingName = _StreamingBindingConfigName
            End Select
        End If
        ' BasicHttpBinding loads the basicHttpBinding configuration entry with this name, so that
        ' entry must exist in the config file.
        loResult = New BasicHttpBinding(lcBindingName)
        Return loResult
    End Function

End Class
