''' <summary>
''' Groups an API key, a restaurant id, login credentials, and the two endpoint URLs for orders and
''' for status.
''' </summary>
Public Class TakeawaySettings
  Public Property API_KEY As String
  Public Property restaurantid As String
  Public Property username As String
  Public Property password As String

  Public Property OrdersUrl As String
  Public Property StatusUrl As String
End Class
