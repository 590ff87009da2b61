' Stand-in for the eCaupo API (ecaupo_api_url, here http://localhost:<port>/ecaupo), Basic
' authentication on every call. GET /api/v2/GetNewOrders answers the waiting orders
' (<data>/ecaupo/orders/<OrderID>.json, one order of the OrderList each) as {"API":{"OrderList":[...]}};
' POST /api/v2/SendTrackingStatus takes {"OrderID","OrderStatus","OrderReason"} for an order given
' out and answers its OrderID and OrderStatus.
Imports Newtonsoft.Json.Linq

Module ECaupo
    Function Route(ctx As HttpListenerContext, body As String) As Boolean
        Dim p = ctx.Request.Url.AbsolutePath
        If Not p.StartsWith("/ecaupo/") Then Return False
        Keep("ecaupo", ctx, body)
        If Not HasAuth(ctx, "Basic") Then
            Answer(ctx, 401, "{""Error"":""Unauthorized""}")
        ElseIf p.EndsWith("/api/v2/GetNewOrders") Then
            Dim list As New JArray(Serve("ecaupo").Select(Function(t) JToken.Parse(t)))
            Answer(ctx, 200, New JObject From {{"API", New JObject From {{"OrderList", list}}}}.ToString(Newtonsoft.Json.Formatting.None))
        ElseIf p.EndsWith("/api/v2/SendTrackingStatus") AndAlso ctx.Request.HttpMethod = "POST" Then
            Dim msg = JObject.Parse(body)
            If Not WasServed("ecaupo", CStr(msg("OrderID"))) Then
                Answer(ctx, 404, New JObject From {{"Error", "Unknown OrderID " & CStr(msg("OrderID"))}}.ToString(Newtonsoft.Json.Formatting.None))
            Else
                Answer(ctx, 200, New JObject From {{"OrderID", msg("OrderID")}, {"OrderStatus", msg("OrderStatus")}}.ToString(Newtonsoft.Json.Formatting.None))
            End If
        Else
            Answer(ctx, 404, "{""Error"":""not found""}")
        End If
        Return True
    End Function
End Module
