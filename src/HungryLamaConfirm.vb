' Reports delivery-time and status changes of a HungryLama order back to the platform. Both public
' methods split the combined "id_key" text at the underscore, fill a HungryLamaOrderStatusMessage
' and pass it to the private Send, which reads the sandbox setting and hands the message to
' HungryLamaClient.SendOrderStatus. A caller gets back the client's reply, an error text when
' anything throws, or Nothing for a status without a mapping.
Option Explicit On
Imports IntraSell_DLL
Imports IntraSell_Net_Base

''' <summary>
''' Same flow as LieferservicePOSAPIConfirm, but through HungryLamaClient, without instance
''' numbers; the sandbox flag is read from hungrylama_sandbox for each send.
''' </summary>
Public Class HungryLamaConfirm

    Private settings As ClassSettings
    Private client As HungryLamaClient

    Public Sub New()
        settings = New ClassSettings()
        client = New HungryLamaClient()
    End Sub


    Public Function SendOrderZustellzeit(orderID_orderKey As String, info As String) As String
        Try
            ModuleLog.WriteLog("HungryLama SendOrderZustellzeit orderID: " & orderID_orderKey & " Info: " & info)
            Dim iZeit As Integer = 0
            'HungryLama zeit immer UTC - minuten hinzufügen
            Try
                If IsNumeric(info) Then
                    ' A numeric string is converted to Integer here; if that conversion throws,
                    ' the Catch keeps 0 minutes.
                    iZeit = info
                End If
            Catch ex1 As Exception
                'info could be an intrasell value
            End Try
            ' orderID_orderKey must hold id and key joined by "_": "123_abc" gives id "123" and
            ' key "abc", text after a second "_" is dropped, and a value without "_" makes index 1
            ' throw, which the outer Catch returns as error text.
            Dim orderID As String = Split(orderID_orderKey, "_")(0)
            Dim orderKey As String = Split(orderID_orderKey, "_")(1)

            ' Local now plus the minutes, converted to UTC.
            Dim zustellzeit As String = Format(Now.AddMinutes(iZeit).ToUniversalTime(), "yyyy-MM-ddTHH:mm:ss+00:00")

            ' At 18:00 local time in UTC+1 with info "30", the time above is 18:30 local, sent as
            ' "…T17:30:00+00:00".
            Dim order As New HungryLamaOrderStatusMessage With {.id = orderID, .key = orderKey, .status = HungryLamaOrderStatus.confirmed_change_delivery_time, .changedDeliveryTime = zustellzeit}
            order.text = "Zustellzeit bestätigt " & zustellzeit
            ' Non-numeric info still confirms with the current time (0 minutes) and only carries
            ' info in the text.
            If Not IsNumeric(info) Then
                order.text = "Zustellung " & info
            End If
            Return Me.Send(order)
        Catch ex As Exception
            ' Errors from splitting, formatting or the client come back as text instead of being
            ' thrown.
            Dim msg = "SendOrderZustellzeit Fehler :" & ex.Message
            ModuleLog.WriteLog(msg)
            Return msg
        End Try
    End Function


    ''' <summary>
    ''' Unlisted statuses return Nothing and send nothing. The order in progress only goes into the
    ''' log line.
    ''' </summary>
    Public Function SendOrderStatus(vorgangInBearbeitung As VorgangInBearbeitung, orderID_orderKey As String, intraSellStatus As String) As String
        Try
            ModuleLog.WriteLog("HungryLama SendOrderStatus " & vorgangInBearbeitung?.ToString() & " orderID: " & orderID_orderKey & " Status: " & intraSellStatus)

            ' Same "id_key" split as in SendOrderZustellzeit, with the same throw when "_" is
            ' missing.
            Dim orderID As String = Split(orderID_orderKey, "_")(0)
            Dim orderKey As String = Split(orderID_orderKey, "_")(1)

            Dim order As New HungryLamaOrderStatusMessage With {.id = orderID, .key = orderKey, .changedDeliveryTime = ""}
            order.text = "Order Status " & intraSellStatus

            ' Three IntraSell statuses share the printed status, and storniert is reported as
            ' error_.
            If intraSellStatus = "NEU" OrElse intraSellStatus = "ausgedruckt" OrElse intraSellStatus = "abgeschlossen" Then
                order.status = HungryLamaOrderStatus.printed
            ElseIf intraSellStatus = "ANGENOMMEN" Then
                order.status = HungryLamaOrderStatus.in_delivery
            ElseIf intraSellStatus = "KUECHE" Then
                order.status = HungryLamaOrderStatus.kitchen
            ElseIf intraSellStatus = "ZUGESTELLT" Then
                order.status = HungryLamaOrderStatus.delivered
            ElseIf intraSellStatus = "storniert" Then
                order.status = HungryLamaOrderStatus.error_
            Else
                ' Other statuses leave before Send, so no request is made and the caller gets
                ' Nothing.
                Return Nothing
            End If
            Return Me.Send(order)

        Catch ex As Exception
            Dim msg = "SendOrderStatus Fehler: " & ex.Message
            ModuleLog.WriteLog(msg)
            Return msg
        End Try
    End Function

    Private Function Send(order As HungryLamaOrderStatusMessage) As String
        ' ucHungryLama's sandbox checkbox writes this key on Click, so a change there applies from
        ' the next send.
        Dim sandbox As Boolean = settings.ReadBoolean("hungrylama_sandbox")
        Return client.SendOrderStatus(sandbox, order)
    End Function

End Class
