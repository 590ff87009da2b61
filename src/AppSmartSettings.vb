''' <summary>
''' Holds AppSmart credentials and endpoint parts and builds the order-list and order-status URLs
''' from them by plain string interpolation, so an empty branch ID still yields a trailing
''' branch_id=.
''' </summary>
Public Class AppSmartSettings

    Public Property Benutzer As String
    Public Property Passwort As String
    Public Property ApiUrl As String
    Public Property Token As String
    Public Property BranchID_Optional As String

    Public ReadOnly Property OrdersUrl As String
        Get
            Return $"{ApiUrl}/s2api/{Token}/ordersmart-pos-api-xml/get-orders?branch_id={BranchID_Optional}"
        End Get
    End Property

    Public ReadOnly Property OrderUrl As String
        Get
            Return $"{ApiUrl}/order/order.php"
        End Get
    End Property

End Class
