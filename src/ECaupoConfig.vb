''' <summary>
''' Holds API credentials and settings, and builds the two endpoint URLs by adding fixed v2 paths to
''' ApiUrl.
''' </summary>
Public Class ECaupoConfig
    Public Property Benutzer As String
    Public Property Passwort As String
    Public Property ApiUrl As String
    Public Property BranchID_Optional As String

    Public ReadOnly Property OrdersUrl As String
        Get
            ' Computed on every read, so it always reflects the current ApiUrl.
            Return Me.ApiUrl & "/api/v2/GetNewOrders"
        End Get
    End Property

    Public ReadOnly Property OrderStatusUrl As String
        Get
            Return Me.ApiUrl & "/api/v2/SendTrackingStatus"
        End Get
    End Property
End Class
