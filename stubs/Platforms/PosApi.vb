' Stand-in for the Takeaway.com (Lieferservice) POS API, which can't be had; reached directly or through
' the TLS front for posapi.takeaway.com, pull-posapi.takeaway.com and sandbox-pull-posapi.takeaway.com.
' GET /1.0|1.1/orders/<restaurant> (Apikey and Basic authentication needed) serves, as one JSON array,
' the orders (one JSON order a file) put into <data>/posapi/orders/<restaurant>, each once: a served
' order moves to <data>/posapi/served/<restaurant>; 204 when there is none. POST /1.0/status keeps the
' status message and answers it back. Every request is kept with its Host and Apikey headers.
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq

Module PosApi
    Function Route(ctx As HttpListenerContext, body As String) As Boolean
        Dim m = Regex.Match(ctx.Request.Url.AbsolutePath, "^/1\.[01]/(orders/([^/]+)|status)$")
        If Not m.Success Then Return False
        Keep("posapi", ctx, body, "Host", "Apikey")
        If String.IsNullOrEmpty(ctx.Request.Headers("Apikey")) OrElse Not HasAuth(ctx, "Basic") Then
            Answer(ctx, 401, "{""message"":""Apikey and Basic authentication needed""}")
        ElseIf m.Groups(2).Success Then
            Dim orders = Serve("posapi", subFolder:=m.Groups(2).Value)
            If orders.Count = 0 Then
                Answer(ctx, 204, "")
            Else
                Answer(ctx, 200, New JArray(orders.Select(Function(t) JToken.Parse(t))).ToString())
            End If
        Else
            Answer(ctx, 200, JObject.Parse(body).ToString())
        End If
        Return True
    End Function
End Module
