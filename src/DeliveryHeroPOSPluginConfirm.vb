Option Explicit On
Imports IntraSell_DLL

''' <summary>
''' Sends delivery time and status changes of a plugin order through DeliveryHeroPOSPluginClient.
''' The client works without instance numbers, so the sandbox flag is read from the unsuffixed
''' key for each send.
''' </summary>
Public Class DeliveryHeroPOSPluginConfirm

    Private settings As ClassSettings
    Private client As DeliveryHeroPOSPluginClient

    Public Sub New()
        settings = New ClassSettings()
        client = New DeliveryHeroPOSPluginClient()
    End Sub


    ''' <summary>
    ''' Accepts the order with the minutes from info; non-numeric info accepts with 0 minutes.
    ''' </summary>
    Public Function SendOrderZustellzeit(orderID As String, info As String) As String
        Try
            ModuleLog.WriteLog("DeliveryHero SendOrderZustellzeit orderID: " & orderID & " Info: " & info)
            Dim iZeit As Integer = 0
            Try
                If IsNumeric(info) Then
                    iZeit = info
                End If
            Catch ex1 As Exception
                'info could be an intrasell value
            End Try
            Dim order As New DeliverHeroPOSPluginStatusMessage With {.id = orderID, .status = DeliverHeroPOSPluginOrderStatus.order_accepted, .minuten = iZeit.ToString()}
            Return Me.Send(order)
        Catch ex As Exception
            Dim msg = "SendOrderZustellzeit Fehler :" & ex.Message
            ModuleLog.WriteLog(msg)
            Return msg
        End Try
    End Function


    ''' <summary>
    ''' Only cancelling and handing over have a plugin status; other statuses return Nothing and
    ''' send nothing.
    ''' </summary>
    Public Function SendOrderStatus(orderID As String, intraSellStatus As String) As String
        Try
            ModuleLog.WriteLog("DeliveryHero SendOrderStatus orderID: " & orderID & " Status: " & intraSellStatus)
            Dim order As New DeliverHeroPOSPluginStatusMessage With {.id = orderID, .minuten = "0"}

            If intraSellStatus = "ANGENOMMEN" Then
                order.status = DeliverHeroPOSPluginOrderStatus.order_picked_up
            ElseIf intraSellStatus = "storniert" Then
                order.status = DeliverHeroPOSPluginOrderStatus.order_rejected
            Else
                Return Nothing
            End If
            Return Me.Send(order)
        Catch ex As Exception
            Dim msg = "SendOrderStatus Fehler: " & ex.Message
            ModuleLog.WriteLog(msg)
            Return msg
        End Try
    End Function

    Private Function Send(order As DeliverHeroPOSPluginStatusMessage) As String
        Dim sandbox As Boolean = settings.ReadBoolean("DeliveryHero_POSPLUGIN_sandbox")
        Return client.SetOrderStatus(sandbox, order)
    End Function

End Class
