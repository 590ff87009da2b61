' Stand-in for the HungryLama order API (hungrylama_api_url, here
' http://localhost:<port>/hungrylama/api/v1/order, and the sandbox's
' https://talsavik-dev-hungrylama-at.azurewebsites.net/api/v1/order through the TLS front), Basic authentication on every call.
' GET <url>/<restaurant id> answers that restaurant's waiting orders (<data>/hungrylama/orders/<id>.json,
' one order each in the POS API's JSON with "restaurantId") as a JSON array; POST <url>/status takes
' the status of an order given out and answers its id and status.
Imports Newtonsoft.Json.Linq

Module HungryLama
    Function Route(ctx As HttpListenerContext, body As String) As Boolean
        Dim p = ctx.Request.Url.AbsolutePath
        If Not p.StartsWith("/hungrylama/") AndAlso ctx.Request.Url.Host <> "talsavik-dev-hungrylama-at.azurewebsites.net" Then Return False
        Keep("hungrylama", ctx, body)
        If Not HasAuth(ctx, "Basic") Then
            Answer(ctx, 401, "{""error"":""unauthorized""}")
        ElseIf ctx.Request.HttpMethod = "POST" AndAlso p.EndsWith("/status") Then
            Dim msg = JObject.Parse(body)
            If Not WasServed("hungrylama", CStr(msg("id"))) Then
                Answer(ctx, 404, New JObject From {{"error", "unknown order " & CStr(msg("id"))}}.ToString(Newtonsoft.Json.Formatting.None))
            Else
                Answer(ctx, 200, New JObject From {{"id", msg("id")}, {"status", msg("status")}}.ToString(Newtonsoft.Json.Formatting.None))
            End If
        ElseIf ctx.Request.HttpMethod = "GET" Then
            Dim restaurant = p.Substring(p.LastIndexOf("/"c) + 1)
            Dim orders = Serve("hungrylama", Function(t) CStr(JObject.Parse(t)("restaurantId")) = restaurant)
            Answer(ctx, 200, "[" & String.Join(",", orders) & "]")
        Else
            Answer(ctx, 404, "{""error"":""not found""}")
        End If
        Return True
    End Function
End Module
