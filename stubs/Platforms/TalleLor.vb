' Stand-in for the TalleLor admin API (TalleLor_api_url, here http://localhost:<port>/tallelor/),
' form POSTs with Bearer authentication. get_orders (external_branch_id, active_status) answers the
' waiting orders of that branch (<data>/tallelor/orders/<id>.json, one order each with "branch_id")
' as {"error":false,"data":[...]} in UTF-8; update_order_status (order_id, status, rider_id) answers the
' values taken for an order given out. DeinRestaurant.vb uses the same routes.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Module TalleLor
    Function Route(ctx As HttpListenerContext, body As String) As Boolean
        Return Handle(ctx, body, "tallelor", "external_branch_id")
    End Function

    ''' <summary>The routes of the admin API below /platform/, the branch named by the form field branchField.</summary>
    Function Handle(ctx As HttpListenerContext, body As String, platform As String, branchField As String) As Boolean
        Dim p = ctx.Request.Url.AbsolutePath
        If Not p.StartsWith("/" & platform & "/") Then Return False
        Keep(platform, ctx, body)
        Dim form = body.Split("&"c).Where(Function(kv) kv.Contains("=")).
            ToDictionary(Function(kv) Uri.UnescapeDataString(kv.Split("="c)(0)), Function(kv) Uri.UnescapeDataString(kv.Split("="c)(1).Replace("+", " ")))
        Dim field = Function(name As String) If(form.ContainsKey(name), form(name), "")
        If Not HasAuth(ctx, "Bearer") Then
            Answer(ctx, 401, "{""error"":true,""message"":""Unauthorized""}")
        ElseIf p.EndsWith("/get_orders") Then
            Dim orders = Serve(platform, Function(t) CStr(JObject.Parse(t)("branch_id")) = field(branchField))
            Answer(ctx, 200, New JObject From {{"error", False}, {"data", New JArray(orders.Select(Function(t) JToken.Parse(t)))}}.ToString(Formatting.None))
        ElseIf p.EndsWith("/update_order_status") AndAlso WasServed(platform, field("order_id")) Then
            Dim taken As New JObject(form.Select(Function(kv) New JProperty(kv.Key, kv.Value)))
            Answer(ctx, 200, New JObject From {{"error", False}, {"data", taken}}.ToString(Formatting.None))
        Else
            Answer(ctx, 404, "{""error"":true,""message"":""not found""}")
        End If
        Return True
    End Function
End Module
