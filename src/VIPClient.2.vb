' Provides the client and order-number helpers used for status reports, while SendOrderStatus here
' only writes log lines and sends no request.
Imports IntraSell_DLL

Module VIPClient

    Private settings As New ClassSettings

    ''' <summary>
    ''' Sets no security protocol itself; the process-wide value from GetFoodraumClient applies once
    ''' that has run.
    ''' </summary>
    Function GetVIPClient() As Net.WebClient
        Dim client = New Net.WebClient
        client.Headers.Add("x-api-key:" & settings.Read("VIP_restaurant_id"))
        Return client
    End Function

    Function DownloadString(client As Net.WebClient, url As String) As String
        ModuleLog.WriteLog("Call URL " & url)
        Return client.DownloadString(url)
    End Function

    ''' <summary>
    ''' Ruft URL auf - ohne Hauptteides EXE läuft weiter
    ''' </summary>
    ''' <param name="orderID"></param>
    ''' <param name="Status"></param>
    Sub SendOrderStatus(orderID As String, minuten As String, Optional Status As String = "NEU")

        ' Only the arguments and a notice are logged; no request is made.
        Try
            ModuleLog.WriteLog("SendOrderStatus orderID :" & orderID & " Info: " & minuten & " Status: " & Status)
            ModuleLog.WriteLog("VIPConfirm in BradaVik client ist NICHT mehr aktiv!")

        Catch ex As Exception
            ModuleLog.WriteLog("SendOrderStatus Fehler :" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' "3_20190906_205325.xml" gives "3"; text without an underscore comes back whole.
    ''' </summary>
    Public Function GetVIPOrderNr(oNr As String) As String
        Return oNr.Replace("</order", "").Split(CChar("_"))(0)
    End Function


    ''' <summary>
    ''' Produces only the two log lines, since SendOrderStatus here sends nothing.
    ''' </summary>
    Sub TestSendOrderStatus()
        SendOrderStatus("3_20190906_205325.xml", "15", "ZUGESTELLT")
    End Sub
End Module
