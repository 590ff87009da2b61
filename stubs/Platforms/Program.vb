' Stand-in for the delivery platforms' web APIs and the error-mail service (ServiceSMS), which can't
' be had. One HTTP program on this machine (port $STUB_PORT, default 8088): for each platform it
' serves the orders someone put into <data>/<platform>/orders and keeps every request it is sent in
' <data>/<platform>/received.log (<data> is $STUB_DATA, default /tmp/zalmedor-stub). Each platform's
' routes are in a file of their own; a route answers True when it took the request (DeliveryHero's,
' which takes any .../order/..., comes last).
Module Program
    Public DataFolder As String = If(Environment.GetEnvironmentVariable("STUB_DATA"), "/tmp/zalmedor-stub")

    Private ReadOnly Routes As New List(Of Func(Of HttpListenerContext, String, Boolean)) From {
        AddressOf ServiceSms.Route,
        AddressOf PosApi.Route,
        AddressOf Takeaway.Route,
        AddressOf AppSmart.Route,
        AddressOf HungryLama.Route,
        AddressOf ECaupo.Route,
        AddressOf APro.Route,
        AddressOf TalleLor.Route,
        AddressOf DeinRestaurant.Route,
        AddressOf Ninja.Route,
        AddressOf DeliveryHero.Route
    }

    Sub Main()
        Dim port = If(Environment.GetEnvironmentVariable("STUB_PORT"), "8088")
        Dim listener As New HttpListener
        listener.Prefixes.Add($"http://+:{port}/")
        listener.Start()
        Console.WriteLine($"Platform stand-in on port {port}, data in {DataFolder}")
        Do
            Dim ctx = listener.GetContext()
            Threading.ThreadPool.QueueUserWorkItem(Sub() Handle(ctx))
        Loop
    End Sub

    Private Sub Handle(ctx As HttpListenerContext)
        Try
            Dim body = New StreamReader(ctx.Request.InputStream, Encoding.UTF8).ReadToEnd()
            Console.WriteLine($"{ctx.Request.HttpMethod} {ctx.Request.Url}")
            If Not Routes.Any(Function(r) r(ctx, body)) Then Answer(ctx, 404, "not found")
        Catch ex As Exception
            Console.WriteLine(ex)
            Try
                Answer(ctx, 500, ex.Message)
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>The platform's folder, created when missing.</summary>
    Public Function Folder(platform As String, Optional subFolder As String = "") As String
        Dim f = Path.Combine(DataFolder, platform, subFolder)
        Directory.CreateDirectory(f)
        Return f
    End Function

    ''' <summary>Appends one request to the platform's received.log, with the named headers after Authorization.</summary>
    Public Sub Keep(platform As String, ctx As HttpListenerContext, body As String, ParamArray headers() As String)
        Dim more = String.Concat(headers.Select(Function(h) $"{h}: {ctx.Request.Headers(h)}{vbLf}"))
        SyncLock Routes
            File.AppendAllText(Path.Combine(Folder(platform), "received.log"),
                               $"{ctx.Request.HttpMethod} {ctx.Request.RawUrl}{vbLf}Authorization: {ctx.Request.Headers("Authorization")}{vbLf}{more}{body}{vbLf}{vbLf}")
        End SyncLock
    End Sub

    Public Sub Answer(ctx As HttpListenerContext, status As Integer, body As String, Optional contentType As String = "application/json")
        Dim bytes = Encoding.UTF8.GetBytes(body)
        ctx.Response.StatusCode = status
        ctx.Response.ContentType = contentType & "; charset=utf-8"
        ctx.Response.ContentLength64 = bytes.Length
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
        ctx.Response.Close()
    End Sub
End Module
