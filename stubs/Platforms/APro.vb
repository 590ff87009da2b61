' Stand-in for the APro order API (APro_api_url, here http://localhost:<port>/apro/api/v1/order/state/pending),
' x-api-key on every call. GET .../order/state/pending answers the waiting orders
' (<data>/apro/orders/<orderID>.json, one order each) as a JSON array; POST .../order/<orderID>/state
' answers the orderID of an order given out.
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq

Module APro
    Function Route(ctx As HttpListenerContext, body As String) As Boolean
        Dim p = ctx.Request.Url.AbsolutePath
        If Not p.StartsWith("/apro/") Then Return False
        Keep("apro", ctx, body, "x-api-key")
        Dim state = Regex.Match(p, "/order/([^/]+)/state$")
        If String.IsNullOrEmpty(ctx.Request.Headers("x-api-key")) Then
            Answer(ctx, 401, "{""message"":""x-api-key needed""}")
        ElseIf p.EndsWith("/order/state/pending") AndAlso ctx.Request.HttpMethod = "GET" Then
            Answer(ctx, 200, New JArray(Serve("apro").Select(Function(t) JToken.Parse(t))).ToString())
        ElseIf state.Success AndAlso ctx.Request.HttpMethod = "POST" Then
            Dim id = state.Groups(1).Value
            If WasServed("apro", id) Then
                Answer(ctx, 200, New JObject From {{"orderID", id}}.ToString(Newtonsoft.Json.Formatting.None))
            Else
                Answer(ctx, 404, New JObject From {{"message", "unknown order " & id}}.ToString(Newtonsoft.Json.Formatting.None))
            End If
        Else
            Answer(ctx, 404, "{""message"":""not found""}")
        End If
        Return True
    End Function
End Module
