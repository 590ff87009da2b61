' Stand-in for the DeliveryHero POS plugin service (DeliveryHero_POSPLUGIN_api_url; the sandbox
' https://localhost:44398/ through the TLS front), which can't be had. With Basic authentication,
' <base>order/<remoteId> lists the ids of the orders (one JSON order a file, <id>.json) put into
' <data>/deliveryhero/orders/<remoteId>, and <base>order/<remoteId>/<id> serves one.
' <base>postOrderStatusDeliveryHero/<remoteId>/username/<u>/password/<p>/remoteOrder/<id>/status/<status>/deliveryTime/<minutes>
' is kept and answered with what it set.
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Module DeliveryHero
    Function Route(ctx As HttpListenerContext, body As String) As Boolean
        Dim url = ctx.Request.Url.AbsolutePath
        ' The status route is matched on the raw path, where escaped values (%23 for "#") stay as sent.
        Dim s = Regex.Match(ctx.Request.RawUrl, "/postOrderStatusDeliveryHero/([^/]+)/username/([^/]*)/password/([^/]*)/remoteOrder/([^/]+)/status/([^/]+)/deliveryTime/([^/]*)$")
        Dim o = Regex.Match(url, "(?<!/takeaway)/order/([^/]+)(?:/([^/]+))?$")
        If Not s.Success AndAlso Not o.Success Then Return False
        Keep("deliveryhero", ctx, body)
        If Not HasAuth(ctx, "Basic") Then
            Answer(ctx, 401, "{""message"":""Basic authentication needed""}")
        ElseIf s.Success Then
            Dim state As New JObject From {{"remoteId", s.Groups(1).Value}, {"remoteOrder", s.Groups(4).Value}, {"status", s.Groups(5).Value}, {"deliveryTime", s.Groups(6).Value}}
            Answer(ctx, 200, state.ToString(Formatting.None))
        Else
            ListOrAnswerOrder(ctx, Folder("deliveryhero", Path.Combine("orders", o.Groups(1).Value)), If(o.Groups(2).Success, o.Groups(2).Value, Nothing))
        End If
        Return True
    End Function
End Module
