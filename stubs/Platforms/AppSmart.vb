' Stand-in for the AppSmart POS API (appsmart_api_url, here http://localhost:<port>/appsmart).
' GET /s2api/<token>/ordersmart-pos-api-xml/get-orders?branch_id=... with Basic authentication
' answers the waiting orders (<data>/appsmart/orders/<id>.xml, one <order> element each) inside
' <response>; GET /order/order.php?a=<token>&o=<id>&ak=<reply>&m=<minutes> with x-api-key answers
' the reply for an order given out.
Imports System.Xml.Linq

Module AppSmart
    Function Route(ctx As HttpListenerContext, body As String) As Boolean
        Dim p = ctx.Request.Url.AbsolutePath
        If Not p.StartsWith("/appsmart/") Then Return False
        Keep("appsmart", ctx, body, "x-api-key")
        Dim q = ctx.Request.QueryString
        If p.EndsWith("/ordersmart-pos-api-xml/get-orders") Then
            If Not HasAuth(ctx, "Basic") Then
                Answer(ctx, 401, "Unauthorized", "text/plain")
            Else
                Dim orders = Serve("appsmart").Select(Function(t) XElement.Parse(t).ToString())
                Answer(ctx, 200, "<response>" & String.Join(vbLf, orders) & "</response>", "application/xml")
            End If
        ElseIf p.EndsWith("/order/order.php") Then
            If String.IsNullOrEmpty(ctx.Request.Headers("x-api-key")) Then
                Answer(ctx, 401, "Unauthorized", "text/plain")
            ElseIf Not WasServed("appsmart", q("o")) Then
                Answer(ctx, 404, "Order " & q("o") & " unknown", "text/plain")
            Else
                Answer(ctx, 200, $"Order {q("o")} {q("ak")} {q("m")}", "text/plain")
            End If
        Else
            Answer(ctx, 404, "not found", "text/plain")
        End If
        Return True
    End Function
End Module
