Imports System.IO
Imports System.Net
Imports System.Text
Imports IntraSell_DLL
Imports IntraSell_Net_Base
Imports Newtonsoft.Json

''' <summary>
''' Beauftragt einen Ninja Fahrer: der Vorgang wird mit ConvertVorgangToNinjaOrder zum JSON und an
''' Ninja_api_url geschickt, der API Key geht im Header "x-api-key" mit.
''' </summary>
Public Class NinjaClient
    Private settings As New ClassSettings

    Public Function GetWebClient() As WebClient
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        Dim client As New WebClient
        client.Encoding = Encoding.UTF8
        client.Headers("x-api-key") = settings.Read("Ninja_api_key")
        Return client
    End Function

    ''' <summary>
    ''' Returns the raw reply. A rejected request (e.g. an order that already exists) returns the
    ''' reply body of the error, so the caller can read it; other errors are thrown.
    ''' </summary>
    Public Function SendOrderForDelivery(cmd As IntraSellVorgangStatusCommand, v As VorgangInBearbeitung) As String
        Dim body As String = New ConvertVorgangToNinjaOrder().Convert(cmd.Typ, cmd.Nummer).ToString(Formatting.None)
        Dim url As String = settings.Read("Ninja_api_url")
        Try
            Dim client As WebClient = GetWebClient()
            client.Headers(HttpRequestHeader.ContentType) = "application/json"
            ModuleLog.WriteLog("Ninja call " & url & " für " & v.ToString())
            Dim response As String = client.UploadString(url, "POST", body)
            ModuleLog.WriteLog("Ninja SendOrderForDelivery OK. Response: " & response)
            Return response
        Catch ex As WebException When ex.Response IsNot Nothing
            Using reader As New StreamReader(ex.Response.GetResponseStream())
                Dim response As String = reader.ReadToEnd()
                ModuleLog.WriteLog("Ninja SendOrderForDelivery Fehler: " & ex.Message & " Response: " & response)
                Return response
            End Using
        End Try
    End Function

    ''' <summary>
    ''' Ninja nimmt nur Aufträge an, eine Statusmeldung an Ninja gibt es nicht. Es wird nur
    ''' protokolliert; Nothing heißt, am Vorgang wird nichts vermerkt.
    ''' </summary>
    Public Function SendOrderStatus(orderID As String, minuten As String, Optional Status As String = "NEU") As String
        ModuleLog.WriteLog("Ninja SendOrderStatus orderID: " & orderID & " Info: " & minuten & " Status: " & Status & " wird nicht gesendet.")
        Return Nothing
    End Function

End Class
