''' <summary>
''' Property bag holding API key, restaurant id, remote id and order and status URLs, with no logic
''' of its own.
''' </summary>
Public Class TakeawaySettings4Talsavik

    Public Property API_KEY As String
    Public Property restaurantid As String
    Public Property remoteId As String
    Public Property OrdersUrl As String
    Public Property StatusUrl As String
 
End Class


''' <summary>
''' Status strings that BuildStatusMsg writes into the JSON "status" field; confirmed also adds
''' changedDeliveryTime.
''' </summary>
Public Class TakeawayOrderStatus
    Public Const printed = "printed"
    Public Const confirmed = "confirmed"
    Public Const error_ = "error"
    Public Const kitchen = "kitchen"
    Public Const in_delivery = "in_delivery"
    Public Const delivered = "delivered"
End Class

Public Class TakeawayOrderStatusMessage
    Public Property id As String

    Public Property key As String

    Public Property status As String

    Public Property changedDeliveryTime As String

    Public Property text As String


End Class
