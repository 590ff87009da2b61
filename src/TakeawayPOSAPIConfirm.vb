' Sends order status and delivery time updates for one order through TakeawayPOSAPIClient,
' building a TakeawayOrderStatusMessage from the combined id and key. Send passes the instance
' number straight to the client with no sandbox choice. Errors inside the public methods are
' logged and returned as text.
Option Explicit On
Imports Newtonsoft.Json.Linq
Imports IntraSell_DLL

Public Class TakeawayPOSAPIConfirm


    Private client As TakeawayPOSAPIClient

    Public Sub New()
        client = New TakeawayPOSAPIClient()
    End Sub


    ''' <summary>
    ''' A numeric info is added as minutes to the current time; non-numeric or out-of-range values
    ''' leave the offset at 0, so the time sent is now. The message status is confirmed in both
    ''' cases.
    ''' </summary>
    Public Function SendOrderZustellzeit(orderID_orderKey As String, info As String, instanzNr As String) As String


        Try
            ModuleLog.WriteLog("SendOrderZustellzeit orderID: " & orderID_orderKey & " Info: " & info)
            Dim iZeit As Integer = 0
            'bradavik zeit immer UTC - minuten hinzufügen

            Try
                If IsNumeric(info) Then
                    iZeit = info
                End If
            Catch ex1 As Exception

            End Try
            ' Splitting "94777748_11045643" on the underscore gives id 94777748 and key 11045643;
            ' a value without an underscore throws here and is reported as an error string.
            Dim orderID As String = Split(orderID_orderKey, "_")(0)
            Dim orderKey As String = Split(orderID_orderKey, "_")(1)
            Dim zustellzeit As String
            Dim order As TakeawayOrderStatusMessage

            Dim dt As DateTime = Now
            dt = dt.AddMinutes(iZeit)

            ' Converted to UTC and written with a fixed +00:00 suffix, e.g. 20:15 local in a UTC+2
            ' zone becomes 18:15:00+00:00.
            zustellzeit = Format(dt.ToUniversalTime, "yyyy-MM-ddTHH:mm:ss+00:00")


            order = New TakeawayOrderStatusMessage With {.id = orderID, .key = orderKey, .status = "confirmed", .changedDeliveryTime = zustellzeit}
            order.text = "Zustellzeit bestätigt " & zustellzeit
            If Not IsNumeric(info) Then
                order.changedDeliveryTime = zustellzeit
                order.text = "Zustellung " & info
            End If
            Return Me.Send(order, instanzNr)
        Catch ex As Exception
            Dim msg = "SendOrderZustellzeit Fehler :" & ex.Message
            ModuleLog.WriteLog(msg)
            Return msg
        End Try
    End Function


    Public Function SendOrderStatus(orderID_orderKey As String, intraSellStatus As String, instanzNr As String) As String
        Try
            ModuleLog.WriteLog("SendOrderStatus orderID: " & orderID_orderKey & " Status: " & intraSellStatus)

            'order_id="94777748_11045643" confirmed_opts="3" printed_opts="2" printed="1" error_opts="16" change_delivery_time="1" change_approximate_delivery_time="4" confirmed="1" config="<config>"/>

            Dim orderID As String = Split(orderID_orderKey, "_")(0)
            Dim orderKey As String = Split(orderID_orderKey, "_")(1)

            Dim zustellzeit As String = ""
            Dim order As TakeawayOrderStatusMessage
            order = New TakeawayOrderStatusMessage With {.id = orderID, .key = orderKey, .changedDeliveryTime = zustellzeit}
            order.text = "Order Status " & intraSellStatus

            ' Exact matches only; unlike LieferservicePOSAPIConfirm, abgeschlossen maps to
            ' confirmed here, and unknown statuses return Nothing with no call to the client.
            If intraSellStatus = "NEU" OrElse intraSellStatus = "ausgedruckt" Then
                order.status = "printed"
            ElseIf intraSellStatus = "abgeschlossen" Then
                order.status = "confirmed"
            ElseIf intraSellStatus = "ANGENOMMEN" Then
                order.status = "in_delivery"
            ElseIf intraSellStatus = "KUECHE" Then
                order.status = "kitchen"
            ElseIf intraSellStatus = "ZUGESTELLT" Then
                order.status = "delivered"
            ElseIf intraSellStatus = "storniert" Then
                order.status = "error"
            Else
                Return Nothing
            End If
            Return Me.Send(order, instanzNr)
        Catch ex As Exception
            Dim msg = "SendOrderStatus Fehler: " & ex.Message
            ModuleLog.WriteLog(msg)
            Return msg
        End Try
    End Function

    ''' <summary>
    ''' Whatever SetOrderStatus returns becomes the result of both public methods.
    ''' </summary>
    Private Function Send(order As TakeawayOrderStatusMessage, instanzNr As String) As String
        Return client.SetOrderStatus(instanzNr, order)
    End Function

End Class
