' Relays order commands raised on ModuleGlobal.CommandRequestEvent to the ordering platform an
' order came from. For each info or status command, the handler reads the order's "woher" column
' from buchVorgang and splits it into a system key and an external order ID. The system key picks
' an ISystemHandler from a dictionary, and that handler's reply is stored as a property on the
' Vorgang. Init has to run first: it initialises the shared IntraSellVorgang and subscribes to the
' event. Dispose unsubscribes and frees the process-wide flag. Each handler class wraps one
' platform client and turns any exception into an "ERROR: ..." string instead of throwing.
Imports System.ServiceModel
Imports IntraSell_DLL
Imports IntraSell_MQTT
Imports IntraSell_Net_Base
Imports Newtonsoft.Json
Imports System.ComponentModel


''' <summary>
''' Listens for IntraSell commands for the life of the instance; Init subscribes it and Dispose
''' unsubscribes it.
''' </summary>
Public Class IntraSellCommandListener
    Implements IDisposable


    ''' <summary>
    ''' Single IntraSellVorgang used to read and write order properties and status; it only gets its
    ''' connection string in Init.
    ''' </summary>
    Private ReadOnly _vorgang As IntraSellVorgang = New IntraSellVorgang()
    Private _disposedValue As Boolean
    ''' <summary>
    ''' A NinjaHandler kept apart from the one in the dictionary; HandleStatusCommand uses it to
    ''' book delivery whatever system the order came from.
    ''' </summary>
    Private ninjaH As New NinjaHandler()
    ' Mapping von SystemName zu Handler-Funktionen
    Private ReadOnly _systemHandlers As New Dictionary(Of String, ISystemHandler) From {
        {Systems.bradavikposapi.ToString, New LieferservicePOSAPIHandler()},
        {Systems.takeawayposapi.ToString, New TakeawayPOSAPIHandler()},
        {Systems.hungrylama.ToString, New HungryLamaHandler()},
        {Systems.VIP.ToString, New VIPHandler()},
        {Systems.appsmart.ToString, New AppSmartHandler()},
        {Systems.mjam.ToString, New DeliveryHeroPOSPluginHandler()},
        {Systems.ecaupo.ToString, New ECaupoHandler()},
        {Systems.apro.ToString, New AProHandler()},
        {Systems.TalleLor.ToString, New TalleLorHandler()},
        {Systems.DeinRestaurant.ToString, New DeinRestaurantHandler()},
        {Systems.Ninja.ToString, New NinjaHandler()}
    }

    ''' <summary>
    ''' The flag is Shared, so only the first successful Init in the process subscribes. Init on
    ''' any later instance returns at once without adding its handler, until the subscribed
    ''' instance is disposed.
    ''' </summary>
    Private Shared _initDone As Boolean = False
    ''' <summary>
    ''' Per-instance flag that is True only on the instance whose Init added the event handler, so
    ''' Dispose on any other instance leaves the shared flag alone.
    ''' </summary>
    Private _subscribed As Boolean
    ''' <summary>
    ''' Shared lock that serialises Init and the flag reset in Dispose across all instances.
    ''' </summary>
    Private Shared ReadOnly _lockObject As New Object()

    ''' <summary>
    ''' Initialises the Vorgang access and subscribes CommandRequestHandler; it does nothing if
    ''' another instance already subscribed.
    ''' </summary>
    Public Sub Init()
        SyncLock (_lockObject)
            If _initDone Then Return

            Try
                ' The Vorgang is initialised before the handler is added, so a failure here leaves
                ' no subscription and _initDone stays False, and a later Init can retry.
                _vorgang.Init(FunctionsDB.GetConnString)
                AddHandler ModuleGlobal.CommandRequestEvent, AddressOf CommandRequestHandler

                _initDone = True
                _subscribed = True
                ModuleLog.WriteDebug("IntraSellCommandListener initialized successfully")
            Catch ex As Exception
                ModuleLog.WriteLog($"Failed to initialize IntraSellCommandListener: {ex.Message}")
                ModuleLog.WriteLog(ex)
                ' The exception is rethrown after logging so the caller sees the failed start;
                ' both flags stay unset.
                Throw
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Event entry point, which can also be called directly. Exceptions are logged and swallowed
    ''' here, so a bad command never propagates back to whatever raised the event.
    ''' </summary>
    Public Sub CommandRequestHandler(cmd As IntraSellCommand)
        ' Null check
        If cmd Is Nothing Then
            ModuleLog.WriteLog("CommandRequestHandler received null command")
            Return
        End If

        Try
            ModuleLog.WriteDebug($"CommandRequestHandler processing: {cmd.Serialize()}")

            ' Select Case True tests the cases top to bottom and runs only the first TypeOf that
            ' matches; any other command type is only logged at debug level.
            Select Case True
                Case TypeOf cmd Is IntraSellVorgangInfoCommand
                    HandleInfoCommand(DirectCast(cmd, IntraSellVorgangInfoCommand))

                Case TypeOf cmd Is IntraSellVorgangStatusCommand
                    HandleStatusCommand(DirectCast(cmd, IntraSellVorgangStatusCommand))

                Case Else
                    ModuleLog.WriteDebug($"Unknown command type: {cmd.GetType().Name}")
            End Select

        Catch ex As Exception
            ModuleLog.WriteLog($"CommandRequestHandler error: {ex.Message}")
            ModuleLog.WriteLog(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Returns "2" only when the Vorgang property "ZalmeDor:InstanzNr" is exactly the text "2"; a
    ''' missing value, "1", " 2" or a read error all give an empty string, so the send still goes
    ''' ahead without an instance number.
    ''' </summary>
    Private Function GetInstanzNr(cmd As IntraSellVorgangCommand) As String
        Try
            Dim instanzNr = _vorgang.GetVorgangEigenschaft(cmd.Typ, cmd.Nummer, "ZalmeDor:InstanzNr")
            If instanzNr Is Nothing Then Return String.Empty

            Dim instanzNrString = instanzNr.ToString()
            Return If(instanzNrString = "2", instanzNrString, String.Empty)

        Catch ex As Exception
            ModuleLog.WriteLog($"GetInstanzNr error: {ex.Message}")
            Return String.Empty
        End Try
    End Function


    ''' <summary>
    ''' Derives the platform and external order ID from buchVorgang.woher, which must have the form
    ''' system:anything:orderId. For example, "mjam:x:123:45" gives System "mjam" and ActualOrderId
    ''' "123:45". Every failure returns Success False with empty strings, and the method never
    ''' throws.
    ''' </summary>
    Private Function GetOrderInfo(cmd As IntraSellVorgangCommand) As (Success As Boolean, ActualOrderId As String, System As String)
        Try
            ' Single quotes in Typ are doubled so the value stays inside the SQL string literal;
            ' Nummer is put into the query as it is.
            Dim typ As String = $"{cmd.Typ}".Replace("'", "''")
            Dim query As String = $"SELECT woher FROM buchVorgang WHERE Nummer={cmd.Nummer} AND Typ='{typ}'"
            Dim value = FunctionsVars.FirstRow(query)

            ' A DBNull (NULL column) and Nothing (no row) are both treated as "no origin recorded"
            ' and fail without logging.
            If IsDBNull(value) OrElse value Is Nothing Then
                Return (False, String.Empty, String.Empty)
            End If

            Dim orderID = CStr(value).Trim()
            If String.IsNullOrEmpty(orderID) Then
                Return (False, String.Empty, String.Empty)
            End If

            Dim parts = orderID.Split(":"c)
            ' Fewer than three colon-separated parts, for example "mjam:123", is rejected, because
            ' the order ID is taken from the third part onwards.
            If parts.Length < 3 Then
                ModuleLog.WriteLog($"Invalid orderID format: {orderID}")
                Return (False, String.Empty, String.Empty)
            End If

            Dim system = parts(0).Trim()
            If String.IsNullOrEmpty(system) Then
                ModuleLog.WriteLog($"Empty system extracted from orderID: {orderID}")
                Return (False, String.Empty, String.Empty)
            End If

            ' The second part is dropped, and the parts from index 2 onwards are rejoined with ":"
            ' so order IDs that contain colons survive. The system part is trimmed but this ID is
            ' not. "appsmart:1:" yields an empty ID and fails.
            Dim actualOrderId = String.Join(":", parts.Skip(2))
            If String.IsNullOrEmpty(actualOrderId) Then
                ModuleLog.WriteLog($"Empty actualOrderID extracted from orderID: {orderID}")
                Return (False, String.Empty, String.Empty)
            End If

            Return (True, actualOrderId, system)

        Catch ex As Exception
            ModuleLog.WriteLog($"GetOrderInfo error: {ex.Message}")
            ModuleLog.WriteLog(ex)
            Return (False, String.Empty, String.Empty)
        End Try
    End Function


    ''' <summary>
    ''' Sends free-text info to the order's platform. GetOrderInfo does its own catching, so calling
    ''' it outside the Try is enough here.
    ''' </summary>
    Private Sub HandleInfoCommand(cmd As IntraSellVorgangInfoCommand)
        If cmd Is Nothing Then
            Return
        End If

        Dim orderInfo = GetOrderInfo(cmd)
        If Not orderInfo.Success Then
            ModuleLog.WriteDebug($"Invalid order info for command: {cmd.Serialize()}")
            Return
        End If

        Try
            ' The serialised command is recorded on the Vorgang before dispatch, so it is kept
            ' even when no handler matches or the send fails.
            _vorgang.SetVorgangEigenschaft(cmd.Typ, cmd.Nummer, "ZalmeDor:CommandRequestHandler", cmd.Serialize)

            ' Keys are the Systems enum names, so the system part of woher must spell an enum
            ' member the same way (for example "mjam") to find a handler.
            If _systemHandlers.ContainsKey(orderInfo.System) Then
                Try
                    ' The handlers return "ERROR: ..." rather than throwing, so that text is
                    ' non-empty and is stored below like a normal reply. This inner Catch only
                    ' sees exceptions from GetInstanzNr's caller path or the dictionary lookup.
                    Dim response = _systemHandlers.Item(orderInfo.System).SendOrderInfo(orderInfo.ActualOrderId, cmd.Info, GetInstanzNr(cmd))
                    If Not String.IsNullOrEmpty(response) Then
                        ' The property name includes the system key, so replies from different
                        ' platforms go to separate properties.
                        _vorgang.SetVorgangEigenschaft(cmd.Typ, cmd.Nummer, $"Send order info {orderInfo.System}", response)
                    End If
                Catch ex As Exception
                    ModuleLog.WriteLog($"Error in handler {orderInfo.System}: {ex.Message}")
                    ModuleLog.WriteLog(ex)
                End Try
            Else
                ModuleLog.WriteDebug($"No handler found for system: {orderInfo.System}")
            End If

        Catch ex As Exception
            ModuleLog.WriteLog($"HandleInfoCommand error: {ex.Message}")
            ModuleLog.WriteLog(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Forwards a status change to the order's platform and, for "WIRD ZUGESTELLT", also books
    ''' delivery through ninjaH.
    ''' </summary>
    Private Sub HandleStatusCommand(cmd As IntraSellVorgangStatusCommand)
        If cmd Is Nothing Then
            Return
        End If

        Dim vorgangInBearbeitung As VorgangInBearbeitung = Nothing
        Try
            ' The VorgangInBearbeitung is built first and handed to both the platform handler and
            ' the delivery booking.
            vorgangInBearbeitung = New VorgangInBearbeitung(cmd.Typ, cmd.Nummer)

            Dim orderInfo = GetOrderInfo(cmd)
            If Not orderInfo.Success Then
                ModuleLog.WriteDebug($"Invalid order info for command: {cmd.Serialize()}")
                Return
            End If

            ' This runs before the command-kind check, so a status-typed command whose command is
            ' not Status is still recorded, then ignored.
            _vorgang.SetVorgangEigenschaft(cmd.Typ, cmd.Nummer, "ZalmeDor:CommandRequestHandler", cmd.Serialize)

            If cmd.command <> IntraSellCommands.Status Then
                ModuleLog.WriteDebug($"Command type is not Status: {cmd.command}")
                Return
            End If

            If _systemHandlers.ContainsKey(orderInfo.System) Then
                Try
                    ' Only some handlers use vorgangInBearbeitung (HungryLama does); the others
                    ' accept it and ignore it.
                    Dim response = _systemHandlers.Item(orderInfo.System).SendOrderStatus(orderInfo.ActualOrderId, cmd.Status, GetInstanzNr(cmd), vorgangInBearbeitung)
                    If Not String.IsNullOrEmpty(response) Then
                        _vorgang.SetVorgangEigenschaft(cmd.Typ, cmd.Nummer, $"Send order status {orderInfo.System}", response)
                    End If
                Catch ex As Exception
                    ModuleLog.WriteLog($"Error in handler {orderInfo.System}: {ex.Message}")
                    ModuleLog.WriteLog(ex)
                End Try
            Else
                ModuleLog.WriteDebug($"No handler found for system: {orderInfo.System}")
            End If

            ' This is reached only when woher parsed and the command is Status. It runs whether or
            ' not a platform handler was found or succeeded.
            If cmd.Status = "WIRD ZUGESTELLT" Then
                Try
                    Dim response_ninjaS As String = ninjaH.SendOrderForDelivery(cmd, vorgangInBearbeitung)
                    ' The status line below interpolates the response, so a Nothing reply becomes
                    ' "" and still sets "ZUGESTELLUNG BEAUFTRAGT"; only a reply starting with
                    ' "ERROR" prevents it.
                    If Not String.IsNullOrEmpty(response_ninjaS) Then
                        _vorgang.SetVorgangEigenschaft(cmd.Typ, cmd.Nummer, "Send order for delivery response", response_ninjaS)
                    End If
                    ' The order status is set once the booking call returns, unless the handler
                    ' reports a failure ("ERROR..."), so a booking that failed is not shown as made.
                    If Not $"{response_ninjaS}".StartsWith("ERROR") Then _vorgang.SetVorgangStatus(cmd.Typ, cmd.Nummer, "ZUGESTELLUNG BEAUFTRAGT")
                Catch ex As Exception
                    ModuleLog.WriteLog($"Error sending order for Ninja delivery: {ex.Message}")
                    ModuleLog.WriteLog(ex)
                End Try
            End If

        Catch ex As Exception
            ModuleLog.WriteLog($"HandleStatusCommand error: {ex.Message}")
            ModuleLog.WriteLog(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Standard dispose pattern; the work runs once, and only when called from Dispose().
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposedValue Then
            If disposing Then
                Try
                    ' The event handler is removed before the shared flag is cleared, so a new
                    ' Init cannot subscribe while this instance is still attached.
                    RemoveHandler ModuleGlobal.CommandRequestEvent, AddressOf CommandRequestHandler
                    ' Only the subscribed listener frees the flag, so a listener made later
                    ' subscribes again.
                    SyncLock (_lockObject)
                        If _subscribed Then _initDone = False
                    End SyncLock

                    ' Only handlers in the dictionary that implement IDisposable are disposed
                    ' here.
                    For Each handler In _systemHandlers.Values
                        If TypeOf handler Is IDisposable Then
                            DirectCast(handler, IDisposable).Dispose()
                        End If
                    Next

                    ModuleLog.WriteDebug("IntraSellCommandListener disposed successfully")
                Catch ex As Exception
                    ' Only the message is logged. _disposedValue is still set below, so a failed
                    ' disposal is not retried.
                    ModuleLog.WriteLog($"Error during disposal: {ex.Message}")
                End Try
            End If

            _disposedValue = True
        End If
    End Sub

    ''' <summary>
    ''' Public disposal; it runs the managed cleanup and tells the GC that no finalizer call is
    ''' needed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class


''' <summary>
''' Forwards to LieferservicePOSAPIConfirm, creating a new instance for each call. Info is sent as
''' the delivery time (SendOrderZustellzeit), and instanzNr is passed through.
''' </summary>
Public Class LieferservicePOSAPIHandler
    Implements ISystemHandler

    Public Function SendOrderInfo(orderID As String, info As String, Optional instanzNr As String = "") As String Implements ISystemHandler.SendOrderInfo
        Try
            Dim confirm = New LieferservicePOSAPIConfirm
            Return confirm.SendOrderZustellzeit(orderID, info, instanzNr)
        Catch ex As Exception
            ModuleLog.WriteLog($"LieferservicePOSAPIHandler.SendOrderInfo error: {ex.Message}")
            Return $"ERROR: {ex.Message}"
        End Try
    End Function

    Public Function SendOrderStatus(orderID As String, status As String, Optional instanzNr As String = "", Optional vorgangInBearbeitung As VorgangInBearbeitung = Nothing) As String Implements ISystemHandler.SendOrderStatus
        Try
            Dim confirm = New LieferservicePOSAPIConfirm
            Return confirm.SendOrderStatus(orderID, status, instanzNr)
        Catch ex As Exception
            ModuleLog.WriteLog($"LieferservicePOSAPIHandler.SendOrderStatus error: {ex.Message}")
            Return $"ERROR: {ex.Message}"
        End Try
    End Function
End Class


''' <summary>
''' Same shape as LieferservicePOSAPIHandler, but it talks to TakeawayPOSAPIConfirm; instanzNr is
''' passed to both calls.
''' </summary>
Public Class TakeawayPOSAPIHandler
    Implements ISystemHandler

    Public Function SendOrderInfo(orderID As String, info As String, Optional instanzNr As String = "") As String Implements ISystemHandler.SendOrderInfo
        Try
            Dim confirm = New TakeawayPOSAPIConfirm
            Return confirm.SendOrderZustellzeit(orderID, info, instanzNr)
        Catch ex As Exception
            ModuleLog.WriteLog($"TakeawayPOSAPIHandler.SendOrderInfo error: {ex.Message}")
            Return $"ERROR: {ex.Message}"
        End Try
    End Function

    Public Function SendOrderStatus(orderID As String, status As String, Optional instanzNr As String = "", Optional vorgangInBearbeitung As VorgangInBearbeitung = Nothing) As String Implements ISystemHandler.SendOrderStatus
        Try
            Dim confirm = New TakeawayPOSAPIConfirm
            Return confirm.SendOrderStatus(orderID, status, instanzNr)
        Catch ex As Exception
            ModuleLog.WriteLog($"TakeawayPOSAPIHandler.SendOrderStatus error: {ex.Message}")
            Return $"ERROR: {ex.Message}"
        End Try
    End Function
End Class


''' <summary>
''' Calls HungryLamaConfirm without instanzNr and turns its result into text. A Nothing result
''' becomes "ERROR: Null response", so the caller always gets a non-empty string.
''' </summary>
Public Class HungryLamaHandler
    Implements ISystemHandler

    Public Function SendOrderInfo(orderID As String, info As String, Optional instanzNr As String = "") As String Implements ISystemHandler.SendOrderInfo
        Try
            Dim confirm = New HungryLamaConfirm
            Dim response = confirm.SendOrderZustellzeit(orderID, info)
            Return If(response IsNot Nothing, response.ToString(), "ERROR: Null response")
        Catch ex As Exception
            ModuleLog.WriteLog($"HungryLamaHandler.SendOrderInfo error: {ex.Message}")
            Return $"ERROR: {ex.Message}"
        End Try
    End Function

    ''' <summary>
    ''' vorgangInBearbeitung is passed first here; if the caller leaves it out, Nothing is
    ''' forwarded.
    ''' </summary>
    Public Function SendOrderStatus(orderID As String, status As String, Optional instanzNr As String = "", Optional vorgangInBearbeitung As VorgangInBearbeitung = Nothing) As String Implements ISystemHandler.SendOrderStatus
        Try
            Dim confirm = New HungryLamaConfirm
            Dim response = confirm.SendOrderStatus(vorgangInBearbeitung, orderID, status)
            Return If(response IsNot Nothing, response.ToString(), "ERROR: Null response")
        Catch ex As Exception
            ModuleLog.WriteLog($"HungryLamaHandler.SendOrderStatus error: {ex.Message}")
            Return $"ERROR: {ex.Message}"
        End Try
    End Function
End Class


''' <summary>
''' Sends through the shared VIPClient. The client's result is discarded, and a fixed confirmation
''' text is returned on success.
''' </summary>
Public Class VIPHandler
    Implements ISystemHandler

    Public Function SendOrderInfo(orderID As String, info As String, Optional instanzNr As String = "") As String Implements ISystemHandler.SendOrderInfo
        Try
            ' Info goes out as the second argument with status "NEU".
            VIPClient.SendOrderStatus(orderID, info, "NEU")
            Return "VIP order info sent"
        Catch ex As Exception
            ModuleLog.WriteLog($"VIPHandler.SendOrderInfo error: {ex.Message}")
            Return $"ERROR: {ex.Message}"
        End Try
    End Function

    Public Function SendOrderStatus(orderID As String, status As String, Optional instanzNr As String = "", Optional vorgangInBearbeitung As VorgangInBearbeitung = Nothing) As String Implements ISystemHandler.SendOrderStatus
        Try
            ' A status update passes "0" in the position where SendOrderInfo passes the info text.
            VIPClient.SendOrderStatus(orderID, "0", status)
            Return "VIP order status sent"
        Catch ex As Exception
            ModuleLog.WriteLog($"VIPHandler.SendOrderStatus error: {ex.Message}")
            Return $"ERROR: {ex.Message}"
        End Try
    End Function
End Class

''' <summary>
''' Same argument pattern as VIPHandler, but it returns AppSmartClient's own result, which may be
''' empty and so not stored.
''' </summary>
Public Class AppSmartHandler
    Implements ISystemHandler

    Public Function SendOrderInfo(orderID As String, info As String, Optional instanzNr As String = "") As String Implements ISystemHandler.SendOrderInfo
        Try
            Return AppSmartClient.SendOrderStatus(orderID, info, "NEU")
        Catch ex As Exception
            ModuleLog.WriteLog($"AppSmartHandler.SendOrderInfo error: {ex.Message}")
            Return $"ERROR: {ex.Message}"
        End Try
    End Function

    Public Function SendOrderStatus(orderID As String, status As String, Optional instanzNr As String = "", Optional vorgangInBearbeitung As VorgangInBearbeitung = Nothing) As String Implements ISystemHandler.SendOrderStatus
        Try
            Return AppSmartClient.SendOrderStatus(orderID, "0", status)
        Catch ex As Exception
            ModuleLog.WriteLog($"AppSmartHandler.SendOrderStatus error: {ex.Message}")
            Return $"ERROR: {ex.Message}"
        End Try
    End Function
End Class


''' <summary>
''' Uses a new DeliveryHeroPOSPluginConfirm for each call; instanzNr and vorgangInBearbeitung are
''' accepted but not forwarded.
''' </summary>
Public Class DeliveryHeroPOSPluginHandler
    Implements ISystemHandler

    Public Function SendOrderInfo(orderID As String, info As String, Optional instanzNr As String = "") As String Implements ISystemHandler.SendOrderInfo
        Try
            Dim confirm = New DeliveryHeroPOSPluginConfirm
            Return confirm.SendOrderZustellzeit(orderID, info)
        Catch ex As Exception
            ModuleLog.WriteLog($"DeliveryHeroPOSPluginHandler.SendOrderInfo error: {ex.Message}")
            Return $"ERROR: {ex.Message}"
        End Try
    End Function

    Public Function SendOrderStatus(orderID As String, status As String, Optional instanzNr As String = "", Optional vorgangInBearbeitung As VorgangInBearbeitung = Nothing) As String Implements ISystemHandler.SendOrderStatus
        Try
            Dim confirm = New DeliveryHeroPOSPluginConfirm
            Return confirm.SendOrderStatus(orderID, status)
        Catch ex As Exception
            ModuleLog.WriteLog($"DeliveryHeroPOSPluginHandler.SendOrderStatus error: {ex.Message}")
            Return $"ERROR: {ex.Message}"
        End Try
    End Function
End Class


''' <summary>
''' Calls the shared ECaupoClient with the same "NEU" / "0" argument pattern and returns its result
''' unchanged.
''' </summary>
Public Class ECaupoHandler
    Implements ISystemHandler

    Public Function SendOrderInfo(orderID As String, info As String, Optional instanzNr As String = "") As String Implements ISystemHandler.SendOrderInfo
        Try
            Return ECaupoClient.SendOrderStatus(orderID, info, "NEU")
        Catch ex As Exception
            ModuleLog.WriteLog($"ECaupoHandler.SendOrderInfo error: {ex.Message}")
            Return $"ERROR: {ex.Message}"
        End Try
    End Function

    Public Function SendOrderStatus(orderID As String, status As String, Optional instanzNr As String = "", Optional vorgangInBearbeitung As VorgangInBearbeitung = Nothing) As String Implements ISystemHandler.SendOrderStatus
        Try
            Return ECaupoClient.SendOrderStatus(orderID, "0", status)
        Catch ex As Exception
            ModuleLog.WriteLog($"ECaupoHandler.SendOrderStatus error: {ex.Message}")
            Return $"ERROR: {ex.Message}"
        End Try
    End Function
End Class


''' <summary>
''' Creates a new AProClient for every call and uses the same "NEU" / "0" argument pattern;
''' instanzNr is not forwarded.
''' </summary>
Public Class AProHandler
    Implements ISystemHandler

    Public Function SendOrderInfo(orderID As String, info As String, Optional instanzNr As String = "") As String Implements ISystemHandler.SendOrderInfo
        Try
            Dim client = New AProClient()
            Return client.SendOrderStatus(orderID, info, "NEU")
        Catch ex As Exception
            ModuleLog.WriteLog($"AProHandler.SendOrderInfo error: {ex.Message}")
            Return $"ERROR: {ex.Message}"
        End Try
    End Function

    Public Function SendOrderStatus(orderID As String, status As String, Optional instanzNr As String = "", Optional vorgangInBearbeitung As VorgangInBearbeitung = Nothing) As String Implements ISystemHandler.SendOrderStatus
        Try
            Dim client = New AProClient()
            Return client.SendOrderStatus(orderID, "0", status)
        Catch ex As Exception
            ModuleLog.WriteLog($"AProHandler.SendOrderStatus error: {ex.Message}")
            Return $"ERROR: {ex.Message}"
        End Try
    End Function
End Class

''' <summary>
''' Creates a new TalleLorClient for every call, with the "NEU" / "0" pattern. Its result is
''' returned as is, and exceptions become "ERROR: ..." text.
''' </summary>
Public Class TalleLorHandler
    Implements ISystemHandler

    Public Function SendOrderInfo(orderID As String, info As String, Optional instanzNr As String = "") As String Implements ISystemHandler.SendOrderInfo
        Try
            Dim client = New TalleLorClient()
            Return client.SendOrderStatus(orderID, info, "NEU")
        Catch ex As Exception
            ModuleLog.WriteLog($"TalleLorHandler.SendOrderInfo error: {ex.Message}")
            Return $"ERROR: {ex.Message}"
        End Try
    End Function

    Public Function SendOrderStatus(orderID As String, status As String, Optional instanzNr As String = "", Optional vorgangInBearbeitung As VorgangInBearbeitung = Nothing) As String Implements ISystemHandler.SendOrderStatus
        Try
            Dim client = New TalleLorClient()
            Return client.SendOrderStatus(orderID, "0", status)
        Catch ex As Exception
            ModuleLog.WriteLog($"TalleLorHandler.SendOrderStatus error: {ex.Message}")
            Return $"ERROR: {ex.Message}"
        End Try
    End Function
End Class
