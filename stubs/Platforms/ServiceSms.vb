' Stand-in for the error-mail web service ServiceSMS (SOAP, contract IServiceSMS): Send keeps each
' mail as a file in <data>/mail and answers with the notification, SendEmailOK set when SendEmail was.
Imports System.Xml.Linq

Module ServiceSms
    Private ReadOnly Soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    Private ReadOnly Tempuri As XNamespace = "http://tempuri.org/"
    Private ReadOnly Contract As XNamespace = "http://schemas.datacontract.org/2004/07/IntraSell_Net_WebExt"

    Function Route(ctx As HttpListenerContext, body As String) As Boolean
        If Not ctx.Request.Url.AbsolutePath.EndsWith("/ServiceSMS/ServiceSMS.svc") Then Return False
        Dim noti = XDocument.Parse(body).Descendants(Tempuri + "kundenNoti").Single()
        Dim mail = String.Join(vbLf, noti.Elements().Select(Function(e) e.Name.LocalName & ": " & e.Value))
        File.WriteAllText(Path.Combine(Folder("mail"), $"{Now:yyyyMMdd-HHmmss-fffffff}.txt"), mail)
        Dim ok = noti.Element(Contract + "SendEmail")?.Value = "true"
        noti.Element(Contract + "SendEmailOK")?.SetValue(ok.ToString().ToLower())
        noti.Name = Tempuri + "SendResult"
        Dim answerXml As New XElement(Soap + "Envelope", New XElement(Soap + "Body", New XElement(Tempuri + "SendResponse", noti)))
        Answer(ctx, 200, answerXml.ToString(SaveOptions.DisableFormatting), "text/xml")
        Return True
    End Function
End Module
