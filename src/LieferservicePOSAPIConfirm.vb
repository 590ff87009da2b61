' Reports order state changes for one order, one message per call. Both public methods split the
' combined order id and key, build a BradaVikOrderStatusMessage and hand it to Send. Any exception
' inside them is logged and returned as an error string instead of being thrown.
Option Explicit On
Imports Newtonsoft.Json.Linq
Imports IntraSell_DLL
Imports System.ServiceModel.Channels
Imports System.ServiceModel

''' <summary>
''' Same flow as TakeawayPOSAPIConfirm, but through BradavikPOSAPIClient. Send also picks sandbox or
''' live for each instance.
''' </summary>
Public Class LieferservicePOSAPIConfirm

    Private settings As ClassSettings
    Private client As BradavikPOSAPIClient

    Public Sub New()
        settings = New ClassSettings()
        client = New BradavikPOSAPIClient()
    End Sub


    ''' <summary>
    ''' info is either a number of minutes from now or free text. A numeric value too large for an
    ''' Integer, such as "99999999999", is caught by the inner Try and leaves the offset at 0; "2.5"
    ''' converts to 2.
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
                'info could be an intrasell value
            End Try
            ' The value must contain an underscore: "94777748_11045643" gives id 94777748 and key
            ' 11045643, while a value without one makes index 1 throw, and the caller gets the
            ' error text.
            Dim orderID As String = Split(orderID_orderKey, "_")(0)
            Dim orderKey As String = Split(orderID_orderKey, "_")(1)
            Dim zustellzeit As String
            Dim order As BradaVikOrderStatusMessage

            Dim dt = Now.AddMinutes(iZeit)
            ' The time is now plus the offset, sent as UTC with an explicit +00:00; for example
            ' info "30" at 12:00 local in a UTC+1 zone gives 11:30:00+00:00.
            zustellzeit = Format(dt.ToUniversalTime(), "yyyy-MM-ddTHH:mm:ss+00:00")

            order = New BradaVikOrderStatusMessage With {.id = orderID, .key = orderKey, .status = "confirmed_change_delivery_time", .changedDeliveryTime = zustellzeit}
            order.text = "Zustellzeit bestätigt " & zustellzeit
            ' For free text the time stays at now, and the message text carries the given text
            ' instead of the confirmation wording.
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
            Dim order As BradaVikOrderStatusMessage
            order = New BradaVikOrderStatusMessage With {.id = orderID, .key = orderKey, .changedDeliveryTime = zustellzeit}
            order.text = "Order Status " & intraSellStatus

            ' Statuses are matched exactly; NEU, ausgedruckt and abgeschlossen all map to printed
            ' here, and any other value returns Nothing without sending anything.
            If intraSellStatus = "NEU" OrElse intraSellStatus = "ausgedruckt" Then
                order.status = "printed"
            ElseIf intraSellStatus = "abgeschlossen" Then
                order.status = "printed"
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
    ''' The sandbox flag is read for each call under a key that ends in the instance number. For
    ''' example, instanzNr "2" reads "bradavik_POSAPI_sandbox2".
    ''' </summary>
    Private Function Send(order As BradaVikOrderStatusMessage, instanzNr As String) As String

        Dim sandbox As Boolean = settings.ReadBoolean("bradavik_POSAPI_sandbox" + instanzNr)
        Return client.SetOrderStatus(sandbox, instanzNr, order)

    End Function

End Class
