' Client-side proxy for a remote WCF service whose contract is IServiceSMS, built on ClientBase.
' The constructors only decide where endpoint settings come from: named configuration entries, an
' address override, or a binding given in code. Every operation passes its argument unchanged to
' the ClientBase channel and returns the service's reply, each in a blocking form and a
' Task-returning form.
Namespace ServiceSMS

    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class ServiceSMSClient
        Inherits System.ServiceModel.ClientBase(Of ZalmeDor.ServiceSMS.IServiceSMS)
        Implements ZalmeDor.ServiceSMS.IServiceSMS

        ''' <summary>
        ''' With no arguments, ClientBase looks for the contract's endpoint in the application
        ''' configuration file.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub

        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        ''' <summary>
        ''' This overload reads no configuration, so binding and address must both be supplied.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        Public Function GetData(ByVal value As Integer) As String Implements ZalmeDor.ServiceSMS.IServiceSMS.GetData
            ' The channel is opened on first use, and communication faults surface here as
            ' exceptions.
            Return MyBase.Channel.GetData(value)
        End Function

        Public Function GetDataAsync(ByVal value As Integer) As System.Threading.Tasks.Task(Of String) Implements ZalmeDor.ServiceSMS.IServiceSMS.GetDataAsync
            Return MyBase.Channel.GetDataAsync(value)
        End Function

        ''' <summary>
        ''' The caller gets back the KundenNotifizierung returned by the service, not the object it
        ''' passed in.
        ''' </summary>
        Public Function Send(ByVal kundenNoti As KundenNotifizierung) As KundenNotifizierung Implements ZalmeDor.ServiceSMS.IServiceSMS.Send
            Return MyBase.Channel.Send(kundenNoti)
        End Function

        Public Function SendAsync(ByVal kundenNoti As KundenNotifizierung) As System.Threading.Tasks.Task(Of KundenNotifizierung) Implements ZalmeDor.ServiceSMS.IServiceSMS.SendAsync
            Return MyBase.Channel.SendAsync(kundenNoti)
        End Function
    End Class
End Namespace
