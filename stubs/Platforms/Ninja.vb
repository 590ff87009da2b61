' Stand-in for the Ninja courier API (Ninja_api_url, .../webhook/order): a POST with the order JSON and
' an x-api-key books a delivery once per order id. The booking is kept in <data>/ninja/received.log
' and <data>/ninja/bookings; the answer carries the new delivery's id, or says the order exists.
Imports Newtonsoft.Json.Linq

Module Ninja
    Function Route(ctx As HttpListenerContext, body As String) As Boolean
        If Not (ctx.Request.HttpMethod = "POST" AndAlso ctx.Request.Url.AbsolutePath.EndsWith("/webhook/order")) Then Return False
        Keep("ninja", ctx, body, "x-api-key")
        If String.IsNullOrEmpty(ctx.Request.Headers("x-api-key")) Then
            Answer(ctx, 401, "{""message"":""x-api-key missing""}")
            Return True
        End If
        Dim order = JObject.Parse(body)
        Dim orderId = CStr(order("id"))
        Dim booking = Path.Combine(Folder("ninja", "bookings"), Uri.EscapeDataString(orderId) & ".json")
        SyncLock GetType(Ninja)
            If File.Exists(booking) Then
                Answer(ctx, 409, New JObject From {{"message", $"Order {orderId} already exists"}}.ToString())
                Return True
            End If
            Dim delivery = "delivery-" & (Directory.GetFiles(Folder("ninja", "bookings")).Length + 1)
            File.WriteAllText(booking, body)
            Answer(ctx, 201, New JObject From {{"id", delivery}, {"order_id", orderId}, {"number", order("number")}, {"status", "created"}}.ToString())
        End SyncLock
        Return True
    End Function
End Module
