' Stand-in for the maker's IntraSell_MQTT library, which can't be had. It subscribes through
' mosquitto_sub (Debian's mosquitto-clients) on the broker set by the settings mqtt_host and
' mqtt_port (default localhost:1883).
Imports IntraSell_DLL

Namespace IntraSell_MQTT
    ''' <summary>One topic subscription; calls received(topic, message) for each message, on its own thread.</summary>
    Public Class MqttSubscription
        Private ReadOnly topic As String
        Private ReadOnly received As Action(Of String, String)
        Private process As Process
        Private stopped As Boolean

        Public Sub New(topic As String, received As Action(Of String, String))
            Me.topic = topic
            Me.received = received
            AddHandler Application.ApplicationExit, Sub() [Stop]()
            AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() [Stop]()
        End Sub

        Public Sub Start()
            Dim settings As New ClassSettings
            Dim host = If(settings.Read("mqtt_host"), "localhost")
            Dim port = If(settings.Read("mqtt_port"), "1883")
            Dim psi As New ProcessStartInfo("mosquitto_sub", $"-h {host} -p {port} -q 1 -v -t ""{topic}""") With {
                .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .CreateNoWindow = True}
            process = New Process With {.StartInfo = psi, .EnableRaisingEvents = True}
            AddHandler process.OutputDataReceived, Sub(s, e)
                                                       If e.Data Is Nothing Then Exit Sub
                                                       Dim i = e.Data.IndexOf(" "c)
                                                       If i > 0 Then received(e.Data.Substring(0, i), e.Data.Substring(i + 1))
                                                   End Sub
            AddHandler process.ErrorDataReceived, Sub(s, e)
                                                      If e.Data IsNot Nothing Then ModuleLog.WriteLog("MQTT " & topic & ": " & e.Data)
                                                  End Sub
            AddHandler process.Exited, Sub()
                                           If stopped Then Exit Sub
                                           ModuleLog.WriteLog("MQTT " & topic & ": connection lost, retrying")
                                           Threading.Thread.Sleep(5000)
                                           If Not stopped Then Start()
                                       End Sub
            process.Start()
            process.BeginOutputReadLine()
            process.BeginErrorReadLine()
            ModuleLog.WriteLog($"MQTT subscribed to {topic} on {host}:{port}")
        End Sub

        Public Sub [Stop]()
            stopped = True
            Try
                If process IsNot Nothing AndAlso Not process.HasExited Then process.Kill()
            Catch
            End Try
        End Sub
    End Class

    ''' <summary>Subscribes to a topic and raises NewCommandDetected for each message.</summary>
    Public Class ucMqttSubscriber
        Inherits UserControl

        Private ReadOnly LabelStatus As New Label With {.Dock = DockStyle.Fill, .Text = "MQTT nicht verbunden"}
        Private topic As String
        Private subscription As MqttSubscription

        Public Event NewCommandDetected(topic As String, command As String)

        Public Sub New()
            Controls.Add(LabelStatus)
        End Sub

        Public Sub Konfiguriere(client As String, user As String, topic As String)
            Me.topic = topic
        End Sub

        Public Sub Connect()
            If subscription IsNot Nothing Then subscription.Stop()
            subscription = New MqttSubscription(topic, AddressOf Received)
            subscription.Start()
            LabelStatus.Text = "MQTT: " & topic
        End Sub

        Private Sub Received(topic As String, message As String)
            If IsHandleCreated Then
                BeginInvoke(Sub() RaiseEvent NewCommandDetected(topic, message))
            Else
                RaiseEvent NewCommandDetected(topic, message)
            End If
        End Sub
    End Class
End Namespace
