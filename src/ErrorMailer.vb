Imports System.ServiceModel


Public Class ErrorMailer

    ''' <summary>
    ''' Overwrites the given notification's email flag, sender, recipient and debug text, then sends
    ''' it synchronously to a fixed service endpoint and returns SendEmailOK. Service errors
    ''' propagate as exceptions.
    ''' </summary>
    Public Shared Function SendSync(nachricht As ZalmeDor.ServiceSMS.KundenNotifizierung) As Boolean

        nachricht.SendEmail = True
        nachricht.EmailAdresseAbsender = "errors@errorreports.example"
        nachricht.EmailAdresseEmpfaenger = "errors@errorreports.example"
        nachricht.DebugText = "Error report"
        Dim smsClientWeb As New ServiceSMS.ServiceSMSClient()

        smsClientWeb.Endpoint.Address = New EndpointAddress("http://www.errorreports.example/ServiceSMS/ServiceSMS.svc")
        Dim result = smsClientWeb.Send(nachricht)
        Return result.SendEmailOK
    End Function

End Class
