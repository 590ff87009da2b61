Imports IntraSell_DLL
Imports IntraSell_Net_Base

Public Class DeinRestaurantHandler
    Implements ISystemHandler

    Public Function SendOrderInfo(orderID As String, info As String, Optional instanzNr As String = "") As String Implements ISystemHandler.SendOrderInfo
        Try
            Dim client As New DeinRestaurantClient
            Return client.SendOrderStatus(orderID, info, "NEU")
        Catch ex As Exception
            ModuleLog.WriteLog($"DeinRestaurantHandler.SendOrderInfo error: {ex.Message}")
            ' Failures come back as an "ERROR: " string instead of an exception, so callers must
            ' check the text.
            Return $"ERROR: {ex.Message}"
        End Try
    End Function

    Public Function SendOrderStatus(orderID As String, status As String, Optional instanzNr As String = "", Optional vorgangInBearbeitung As VorgangInBearbeitung = Nothing) As String Implements ISystemHandler.SendOrderStatus
        Try
            Dim client As New DeinRestaurantClient
            Return client.SendOrderStatus(orderID, "0", status)
        Catch ex As Exception
            ModuleLog.WriteLog($"DeinRestaurantHandler.SendOrderStatus error: {ex.Message}")
            Return $"ERROR: {ex.Message}"
        End Try
    End Function
End Class

' Thread-safe NinjaHandler class
Public Class NinjaHandler
    Implements ISystemHandler

    ' Track the last time the API was called for each order to avoid duplicate calls
    Private lastCall As New Dictionary(Of String, DateTime)

    ' Thread-safe lock object
    Private ReadOnly _ninjaLockObject As New Object()

    ' Handles the specific NinjaClient operation with lock protection
    Friend Function SendOrderForDelivery(cmd As IntraSellVorgangStatusCommand, vorgangInBearbeitung As VorgangInBearbeitung) As String
        ' The lock makes the time check and the lastCall update one step, so two concurrent
        ' bookings cannot both pass. It is held through the client call and the notification.
        SyncLock _ninjaLockObject
            Try
                ModuleLog.WriteLog($"NinjaHandler:SendOrderForDelivery {vorgangInBearbeitung}")

                ' Check if we've called recently (within 5 seconds) to avoid duplicates
                Dim last As DateTime
                lastCall.TryGetValue(cmd.Typ & cmd.Nummer, last)
                Dim timeSinceLastCall = DateTime.Now.Subtract(last)
                ' lastCall is per order, so only a booking of the same order within 5 seconds is
                ' skipped. Example: calls for AU15 at 10:00:00 and 10:00:03 are 3 s apart, so the
                ' second is skipped; a call at 10:00:05 is exactly 5 s after and goes through. The
                ' first call of an order compares against DateTime.MinValue and always passes.
                If timeSinceLastCall.TotalSeconds < 5 Then
                    ModuleLog.WriteLog("NinjaHandler:SendOrderForDelivery skipped - duplicate request within 5 seconds")
                    Return "SKIPPED_DUPLICATE_REQUEST"
                End If

                ' Update the last call timestamp
                lastCall(cmd.Typ & cmd.Nummer) = DateTime.Now

                ' Create the delivery client and process the request
                Dim client As New NinjaClient
                ' lastCall is already set here, so an empty, failed or throwing call still blocks
                ' a retry of this order for 5 seconds.
                Dim response As String = client.SendOrderForDelivery(cmd, vorgangInBearbeitung)

                ' Handle empty response
                If String.IsNullOrEmpty(response) Then
                    ModuleLog.WriteLog("NinjaHandler: Empty response from NinjaClient")
                    Return "ERROR_EMPTY_RESPONSE"
                End If

                ' Check the response for success or already exists status
                Dim erfolg As Boolean = response.Contains("""id""")
                ' Both flags are plain substring tests on the raw response, so "exists" anywhere
                ' in it counts, and one response can set both.
                Dim alreadyExists As Boolean = response.Contains("exists")

                ' Show result in notification
                ShowNinjaNotification(erfolg, alreadyExists, response)

                Return response
            Catch ex As Exception
                ModuleLog.WriteLog($"NinjaHandler:SendOrderForDelivery error: {ex.Message}")
                ModuleLog.WriteLog(ex)
                ModuleMessages.HandleAppError(ex)
                Return $"ERROR: {ex.Message}"
            End Try
        End SyncLock
    End Function

    ' Helper method to show notification with minimal code duplication
    Private Sub ShowNinjaNotification(erfolg As Boolean, alreadyExists As Boolean, response As String)
        Try
            ' An already existing order suppresses the notice even when erfolg is True.
            If alreadyExists Then
                ' Don't show a notification for already existing orders
                ModuleLog.WriteLog("NINJA order already exists, skipping notification")
                Return
            End If

            Dim msg As New Achtung
            msg.BackgroundImage = My.Resources.NINJAS_Logo_Black
            msg.BackgroundImageLayout = ImageLayout.Center

            If erfolg Then
                msg.ShowMessage("NINJA.Jetzt", "Ein NINJA.jetzt Fahrer wurde beauftragt!" & vbCrLf & "Ergebnis: " & vbCrLf & response)
            Else
                msg.BackColor = Color.Red
                msg.ShowMessage("NINJA.Jetzt", "Ein NINJA.jetzt Fahrer wurde NICHT beauftragt!" & vbCrLf & "Ergebnis: " & vbCrLf & response)
            End If
            msg.Show()
        Catch ex As Exception
            ' A failed notice is only logged, and the response is still returned to the caller.
            ModuleLog.WriteLog($"Error showing NINJA notification: {ex.Message}")
        End Try
    End Sub

    ' Implement ISystemHandler interface methods
    Public Function SendOrderInfo(orderID As String, info As String, Optional instanzNr As String = "") As String Implements ISystemHandler.SendOrderInfo
        Try
            Dim client As New NinjaClient
            Return client.SendOrderStatus(orderID, info, "NEU")
        Catch ex As Exception
            ModuleLog.WriteLog($"NinjaHandler.SendOrderInfo error: {ex.Message}")
            Return $"ERROR: {ex.Message}"
        End Try
    End Function

    Public Function SendOrderStatus(orderID As String, status As String, Optional instanzNr As String = "", Optional vorgangInBearbeitung As VorgangInBearbeitung = Nothing) As String Implements ISystemHandler.SendOrderStatus
        Try
            Dim client As New NinjaClient
            Return client.SendOrderStatus(orderID, "0", status)
        Catch ex As Exception
            ModuleLog.WriteLog($"NinjaHandler.SendOrderStatus error: {ex.Message}")
            Return $"ERROR: {ex.Message}"
        End Try
    End Function
End Class
