' Declares the WCF client contract for an SMS service, bound under the configuration name
' ServiceSMS.IServiceSMS. Each operation comes as a blocking method and a Task-returning twin.
Option Strict Off
Option Explicit On

Namespace ServiceSMS
''' <summary>
''' ConfigurationName must match the contract named by a client endpoint in the application
''' configuration, or no endpoint can be found for this contract.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ServiceModel.ServiceContractAttribute(ConfigurationName:="ServiceSMS.IServiceSMS")>  _
Public Interface IServiceSMS
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServiceSMS/GetData", ReplyAction:="http://tempuri.org/IServiceSMS/GetDataResponse")>  _
    Function GetData(ByVal value As Integer) As String
    
    ''' <summary>
    ''' This has the same Action and ReplyAction as GetData, so both send the same message and the
    ''' caller only chooses between waiting and awaiting.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServiceSMS/GetData", ReplyAction:="http://tempuri.org/IServiceSMS/GetDataResponse")>  _
    Function GetDataAsync(ByVal value As Integer) As System.Threading.Tasks.Task(Of String)
    
    ''' <summary>
    ''' The notification is serialized and sent, and a separate KundenNotifizierung comes back as
    ''' the reply, so the server's results are read from the return value, not from the argument.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServiceSMS/Send", ReplyAction:="http://tempuri.org/IServiceSMS/SendResponse")>  _
    Function Send(ByVal kundenNoti As KundenNotifizierung) As KundenNotifizierung
    
    ''' <summary>
    ''' This shares Send's SOAP action; awaiting the Task yields the same reply object that Send
    ''' returns.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServiceSMS/Send", ReplyAction:="http://tempuri.org/IServiceSMS/SendResponse")>  _
    Function SendAsync(ByVal kundenNoti As KundenNotifizierung) As System.Threading.Tasks.Task(Of KundenNotifizierung)
    
End Interface

End Namespace
