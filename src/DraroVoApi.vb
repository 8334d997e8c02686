Option Compare Text

Imports System.Configuration
Imports System.Runtime.Serialization
Imports System.ServiceModel
Imports System.ServiceModel.Channels

''' <summary>
''' Service reference of the ERP's application server ("DraroVo API"): ApiClient asks it to run a
''' CustCommon member by name on the server, against the connection strings and the user it sends.
''' The endpoint comes from the program's config: the appSetting "DraroVoApi.Address" (BasicHttpBinding),
''' or else the system.serviceModel client endpoint whose contract is "DraroVoApi.IDraroVoApi".
''' </summary>
Namespace DraroVoApi

    ''' <summary>
    ''' Codes of a server reply. Every positive code is a success (ApiClient normalises it to Success).
    ''' </summary>
    <DataContract(Name:="OperationResultCode", [Namespace]:="http://schemas.datacontract.org/2004/07/DraroVoApi")>
    Public Enum OperationResultCode
        ''' <summary>An argument of a type the call can't carry; nothing was run.</summary>
        <EnumMember> UnsuporedPrameterType = -2
        ''' <summary>The member threw, or could not be found or called; Message holds the reason.</summary>
        <EnumMember> Exception = -1
        ''' <summary>The member ran; Value holds its result as text.</summary>
        <EnumMember> Success = 1
    End Enum

    ''' <summary>
    ''' One argument of the call: the .NET type name of the value (Int32, Double, DateTime, Boolean,
    ''' String, RKbaseDataSet, ... Object for Nothing) and the value written as text.
    ''' </summary>
    <DataContract(Name:="OperationParameter", [Namespace]:="http://schemas.datacontract.org/2004/07/DraroVoApi")>
    Public Class OperationParameter
        <DataMember(Order:=0)> Public Property Type As String
        <DataMember(Order:=1)> Public Property Value As String
    End Class

    ''' <summary>
    ''' The server's reply: the member's result as text, or the error with its stack trace and details.
    ''' </summary>
    <DataContract(Name:="OperationResult", [Namespace]:="http://schemas.datacontract.org/2004/07/DraroVoApi")>
    Public Class OperationResult
        <DataMember(Order:=0)> Public Property Code As OperationResultCode
        <DataMember(Order:=1)> Public Property Value As String
        <DataMember(Order:=2)> Public Property Message As String
        <DataMember(Order:=3)> Public Property StackTrace As String
        <DataMember(Order:=4)> Public Property Details As String
    End Class

    <ServiceContract([Namespace]:="http://tempuri.org/", ConfigurationName:="DraroVoApi.IDraroVoApi")>
    Public Interface IDraroVoApi
        ''' <summary>
        ''' Runs the member methodName ("Namespace.Class.Member") with the parameters, against the
        ''' database of connectionString (users in usersConnectionString) as the given user.
        ''' </summary>
        <OperationContract(Action:="http://tempuri.org/IDraroVoApi/Execute", ReplyAction:="http://tempuri.org/IDraroVoApi/ExecuteResponse")>
        Function Execute(ByVal methodName As String, ByVal connectionString As String, ByVal usersConnectionString As String,
                         ByVal user As RKbaseCommon.CommonRes.UserInfo, ByVal parameters As OperationParameter()) As OperationResult
    End Interface

    ''' <summary>
    ''' Client of the DraroVo API. The parameterless form takes its endpoint from the program's config;
    ''' Dispose closes the channel, or aborts it when it has faulted, so a failed call surfaces as its
    ''' own error and not as a failure to close.
    ''' </summary>
    Public Class DraroVoApiClient
        Inherits ClientBase(Of IDraroVoApi)
        Implements IDraroVoApi, IDisposable

        Private Const ADDRESS_SETTING As String = "DraroVoApi.Address"
        Private Const TIMEOUT_SETTING As String = "DraroVoApi.Timeout"
        Private Const CONTRACT_NAME As String = "DraroVoApi.IDraroVoApi"

        Public Sub New()
            MyBase.New(ConfiguredBinding(), ConfiguredAddress())
        End Sub

        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub

        Public Sub New(ByVal binding As Binding, ByVal remoteAddress As EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        Public Function Execute(ByVal methodName As String, ByVal connectionString As String, ByVal usersConnectionString As String,
                                ByVal user As RKbaseCommon.CommonRes.UserInfo, ByVal parameters As OperationParameter()) As OperationResult Implements IDraroVoApi.Execute
            Return Channel.Execute(methodName, connectionString, usersConnectionString, user, parameters)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If State = CommunicationState.Faulted Then
                Abort()
            ElseIf State <> CommunicationState.Closed Then
                Try
                    Close()
                Catch ex As CommunicationException
                    Abort()
                Catch ex As TimeoutException
                    Abort()
                End Try
            End If
        End Sub

        ''' <summary>
        ''' The client endpoint of the config's system.serviceModel section for this contract, or Nothing.
        ''' </summary>
        Private Shared Function ConfigEndpoint() As System.ServiceModel.Configuration.ChannelEndpointElement
            Dim section = TryCast(ConfigurationManager.GetSection("system.serviceModel/client"), System.ServiceModel.Configuration.ClientSection)
            If section Is Nothing Then Return Nothing
            For Each ep As System.ServiceModel.Configuration.ChannelEndpointElement In section.Endpoints
                If ep.Contract = CONTRACT_NAME OrElse ep.Contract = GetType(IDraroVoApi).FullName Then Return ep
            Next
            Return Nothing
        End Function

        Private Shared Function ConfiguredAddress() As EndpointAddress
            Dim address As String = RKbaseCommon.CommonRes.ConfigStr(ADDRESS_SETTING, "")
            If address = "" Then
                Dim ep = ConfigEndpoint()
                If ep IsNot Nothing AndAlso ep.Address IsNot Nothing Then address = ep.Address.ToString()
            End If
            If address = "" Then
                Throw New InvalidOperationException("The DraroVo API has no address: set the appSetting """ & ADDRESS_SETTING &
                                                    """ or a client endpoint for the contract """ & CONTRACT_NAME & """.")
            End If
            Return New EndpointAddress(address)
        End Function

        ''' <summary>
        ''' BasicHttpBinding (transport security for an https address) sized for datasets sent as JSON;
        ''' a named basicHttpBinding configuration of the config's client endpoint is used when it has one.
        ''' </summary>
        Private Shared Function ConfiguredBinding() As Binding
            Dim binding As BasicHttpBinding
            Dim ep As System.ServiceModel.Configuration.ChannelEndpointElement = Nothing
            If RKbaseCommon.CommonRes.ConfigStr(ADDRESS_SETTING, "") = "" Then ep = ConfigEndpoint()
            If ep IsNot Nothing AndAlso ep.Binding = "basicHttpBinding" AndAlso ep.BindingConfiguration <> "" Then
                Return New BasicHttpBinding(ep.BindingConfiguration)
            End If

            Dim address As String = RKbaseCommon.CommonRes.ConfigStr(ADDRESS_SETTING, If(ep IsNot Nothing AndAlso ep.Address IsNot Nothing, ep.Address.ToString(), ""))
            If address.StartsWith("https:", StringComparison.OrdinalIgnoreCase) Then
                binding = New BasicHttpBinding(BasicHttpSecurityMode.Transport)
            Else
                binding = New BasicHttpBinding(BasicHttpSecurityMode.None)
            End If
            binding.MaxReceivedMessageSize = Integer.MaxValue
            binding.MaxBufferSize = Integer.MaxValue
            binding.ReaderQuotas.MaxStringContentLength = Integer.MaxValue
            binding.ReaderQuotas.MaxArrayLength = Integer.MaxValue
            ' Seconds a call may take; the server runs postings that can take a while.
            Dim seconds As Integer = RKbaseCommon.CommonRes.ConfigInt(TIMEOUT_SETTING, 60)
            If seconds > 0 Then
                binding.SendTimeout = TimeSpan.FromSeconds(seconds)
                binding.ReceiveTimeout = TimeSpan.FromSeconds(seconds)
            End If
            Return binding
        End Function
    End Class

End Namespace
