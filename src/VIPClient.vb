' Module-level helpers for a second order service: a WebClient carrying an API key header, a
' logged string download, and extraction of an order number from a file name.
Imports System.Net
Imports System.Runtime.InteropServices

Imports System.Xml
Imports System.Xml.Serialization

Imports System.Net.Http
Imports IntraSell_DLL
Imports IntraSell_DLL.ModuleLog
Imports IntraSell_Net_Base

Module VIPClient
    Dim settings As New ClassSettings

    Public Function GetVIPClient() As WebClient
        Dim client = New WebClient

        Dim vip_api_key As String = settings.Read("VIP_restaurant_id")
        ' The single-string "name:value" form is parsed into the x-api-key header, whose value
        ' comes from the VIP_restaurant_id setting.
        client.Headers.Add("x-api-key:" & vip_api_key)
        Return client
    End Function

    Public Function DownloadString(client As WebClient, url As String) As String
        WriteLog("Call URL " & url)
        Return client.DownloadString(url)
    End Function

    Public Sub SendOrderStatus(orderID As String, minuten As String, Optional Status As String = "NEU")
        Try
            WriteLog("SendOrderStatus orderID :" & orderID & " Info: " & minuten & " Status: " & Status)
            ' Versand der Statusmeldung entfernt, wird nicht mehr unterstützt!
            WriteLog("VIPConfirm in BradaVik client ist NICHT mehr aktiv!")
        Catch ex As Exception
            WriteLog("SendOrderStatus Fehler :" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Strips "&lt;/order" and keeps the part before the first underscore, e.g. "3_x.xml" gives
    ''' "3"; with no underscore, the whole string is returned.
    ''' </summary>
    Public Function GetVIPOrderNr(oNr As String) As String
        Dim tmp As String
        tmp = oNr.Replace("</order", "")
        GetVIPOrderNr = tmp.Split("_"c)(0)
    End Function

    Public Sub TestSendOrderStatus()
        Dim orderId As String = "3_20190906_205325.xml"
        SendOrderStatus(orderId, "15", "ZUGESTELLT")
    End Sub
End Module
