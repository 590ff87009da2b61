' Stand-in for the Takeaway relay www.talsavik.example/DeliveryHeroPOSPlugin/takeaway/..., which can't be
' had; reached through the TLS front. login|logout/<remoteId>/restaurant/<id>/apiKey/<key> keep the
' restaurant's state in <data>/takeaway/state/<remoteId>.json; order/<remoteId> lists the names of the
' orders (one JSON order a file, <name>.json) put into <data>/takeaway/orders/<remoteId>, and
' order/<remoteId>/<name> serves one; postOrderStatus/<remoteId>/restaurant/<id>/apiKey/<key> keeps the
' status message and answers it back.
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq

Module Takeaway
    Function Route(ctx As HttpListenerContext, body As String) As Boolean
        Dim m = Regex.Match(ctx.Request.Url.AbsolutePath, "/DeliveryHeroPOSPlugin/takeaway/(login|logout|postOrderStatus|order)/([^/]+)(?:/restaurant/([^/]+)/apiKey/([^/]+)|/([^/]+))?$")
        If Not m.Success Then Return False
        Keep("takeaway", ctx, body)
        Dim remoteId = m.Groups(2).Value
        Dim orders = Folder("takeaway", Path.Combine("orders", remoteId))
        Select Case m.Groups(1).Value
            Case "login", "logout"
                Dim state As New JObject From {{"remoteId", remoteId}, {"restaurant", m.Groups(3).Value}, {"apiKey", m.Groups(4).Value},
                                               {"state", If(m.Groups(1).Value = "login", "online", "offline")}, {"changed", Now.ToString("s")}}
                File.WriteAllText(Path.Combine(Folder("takeaway", "state"), remoteId & ".json"), state.ToString())
                Answer(ctx, 200, state.ToString())
            Case "postOrderStatus"
                Answer(ctx, 200, JObject.Parse(body).ToString())
            Case Else
                ListOrAnswerOrder(ctx, orders, If(m.Groups(5).Success, m.Groups(5).Value, Nothing))
        End Select
        Return True
    End Function
End Module
