' Declares the service contract for sending customer notifications, with each operation in a
' blocking form and a Task-based form.
Imports System.CodeDom.Compiler

Namespace ServiceSMS
''' <summary>
''' ConfigurationName lets the client endpoint configuration refer to this contract as
''' ServiceSMS.IServiceSMS.
''' </summary>
<GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")> _
<System.ServiceModel.ServiceContractAttribute(ConfigurationName:="ServiceSMS.IServiceSMS")> _
Public Interface IServiceSMS

    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServiceSMS/GetData", ReplyAction:="http://tempuri.org/IServiceSMS/GetDataResponse")> _
    Function GetData(ByVal value As Integer) As String

    ''' <summary>
    ''' Shares GetData's action, so both methods reach one service operation; only the way the
    ''' client waits for the reply differs.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServiceSMS/GetData", ReplyAction:="http://tempuri.org/IServiceSMS/GetDataResponse")> _
    Function GetDataAsync(ByVal value As Integer) As System.Threading.Tasks.Task(Of String)

    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServiceSMS/Send", ReplyAction:="http://tempuri.org/IServiceSMS/SendResponse")> _
    Function Send(ByVal kundenNoti As KundenNotifizierung) As KundenNotifizierung

    ''' <summary>
    ''' Same action as Send. The returned KundenNotifizierung is the service's reply, not the object
    ''' passed in.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServiceSMS/Send", ReplyAction:="http://tempuri.org/IServiceSMS/SendResponse")> _
    Function SendAsync(ByVal kundenNoti As KundenNotifizierung) As System.Threading.Tasks.Task(Of KundenNotifizierung)

End Interface
End Namespace
