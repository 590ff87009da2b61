' Stand-in for the maker's command classes and ModuleGlobal (IntraSell_DLL, IntraSell_Net_Base), which
' can't be had. IntraSell sends its commands as JSON (Serialize) on the MQTT topic
' intrasell/<database>/commands of the broker set by the settings mqtt_host and mqtt_port; they are
' raised as CommandRequestEvent, as RequestCommandDirekt raises the commands of this program.
Imports IntraSell_DLL
Imports IntraSell_MQTT
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters
Imports Newtonsoft.Json.Linq

Namespace IntraSell_DLL
    Public Enum IntraSellCommands
        Status
        SetVorgangStatus
    End Enum

    Public Class IntraSellCommand
        Private Shared ReadOnly serializer As JsonSerializer = JsonSerializer.Create(New JsonSerializerSettings With {.Converters = {New StringEnumConverter()}})

        ''' <summary>The command as JSON, its class name in "type".</summary>
        Public Function Serialize() As String
            Dim j = JObject.FromObject(Me, serializer)
            j.AddFirst(New JProperty("type", Me.GetType().Name))
            Return j.ToString(Formatting.None)
        End Function

        Public Shared Function Deserialize(json As String) As IntraSellCommand
            Dim j = JObject.Parse(json)
            Dim t = GetType(IntraSellCommand).Assembly.GetType("IntraSell_DLL." & CStr(j("type")))
            If t Is Nothing OrElse Not GetType(IntraSellCommand).IsAssignableFrom(t) Then Throw New ArgumentException("Unknown command " & CStr(j("type")))
            Return j.ToObject(t, serializer)
        End Function
    End Class

    Public Class IntraSellVorgangCommand
        Inherits IntraSellCommand
        Public Property Typ As String
        Public Property Nummer As Integer
    End Class

    Public Class IntraSellVorgangInfoCommand
        Inherits IntraSellVorgangCommand
        Public Property Info As String
    End Class

    Public Class IntraSellVorgangStatusCommand
        Inherits IntraSellVorgangCommand
        Public Property Status As String
        Public Property command As IntraSellCommands
    End Class
End Namespace

Namespace IntraSell_Net_Base
    Public Delegate Sub CommandRequestEventHandler(cmd As IntraSellCommand)

    Public Module ModuleGlobal
        Private handlers As CommandRequestEventHandler
        Private subscription As MqttSubscription

        ''' <summary>The first handler starts listening for IntraSell's commands on the broker.</summary>
        Public Custom Event CommandRequestEvent As CommandRequestEventHandler
            AddHandler(value As CommandRequestEventHandler)
                handlers = [Delegate].Combine(handlers, value)
                If subscription Is Nothing Then
                    subscription = New MqttSubscription(CommandTopic(), AddressOf CommandReceived)
                    subscription.Start()
                End If
            End AddHandler
            RemoveHandler(value As CommandRequestEventHandler)
                handlers = [Delegate].Remove(handlers, value)
            End RemoveHandler
            RaiseEvent(cmd As IntraSellCommand)
                If handlers IsNot Nothing Then handlers.Invoke(cmd)
            End RaiseEvent
        End Event

        ''' <summary>The topic of the IntraSell database the program works on.</summary>
        Public Function CommandTopic() As String
            Return "intrasell/" & New MySqlConnectionStringBuilder(GetConnString()).Database & "/commands"
        End Function

        Public Sub RequestCommandDirekt(cmd As IntraSellCommand)
            RaiseEvent CommandRequestEvent(cmd)
        End Sub

        Private Sub CommandReceived(topic As String, message As String)
            Try
                Dim cmd = IntraSellCommand.Deserialize(message)
                OnUiThread(Sub() RaiseEvent CommandRequestEvent(cmd))
            Catch ex As Exception
                ModuleLog.WriteLog("Command not understood: " & message & " " & ex.Message)
            End Try
        End Sub

        ''' <summary>Runs action on the thread of the program's first window, if there is one.</summary>
        Public Sub OnUiThread(action As Action)
            Dim f = Application.OpenForms.Cast(Of Form).FirstOrDefault()
            If f IsNot Nothing AndAlso f.IsHandleCreated Then f.BeginInvoke(action) Else action()
        End Sub
    End Module

    ''' <summary>The order a command is being handled for.</summary>
    Public Class VorgangInBearbeitung
        Public ReadOnly Property Typ As String
        Public ReadOnly Property Nummer As Integer

        Public Sub New(typ As String, nummer As Integer)
            Me.Typ = typ
            Me.Nummer = nummer
        End Sub

        Public Overrides Function ToString() As String
            Return Typ & Nummer
        End Function
    End Class
End Namespace
