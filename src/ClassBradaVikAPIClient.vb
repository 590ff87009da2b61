Imports IntraSell_DLL
Imports Newtonsoft.Json
Imports System.Net
Imports System.IO

Public Class BradavikPOSAPIClient


    Public Function GetConnectionSettings(sandbox As Boolean, InstanzNr As String) As TakeawaySettings
        Dim s As New ClassSettings
        Dim res As New TakeawaySettings

        If sandbox Then
            res.OrdersUrl = "https://sandbox-pull-posapi.takeaway.com/1.0/orders/1234567"
            res.StatusUrl = "https://sandbox-pull-posapi.takeaway.com/1.0/status"
            res.API_KEY = "abc123"
            res.restaurantid = "test-username-123"
            res.username = "test-username-123"
            res.password = "test-password-123"
        Else
            res.OrdersUrl = s.Read("bradavik_POSAPI_api_url" & InstanzNr)
            res.StatusUrl = s.Read("bradavik_POSAPI_api_url" & InstanzNr).Replace("orders/<RestaurantId>", "status")
            res.API_KEY = s.Read("bradavik_POSAPI_api_key" & InstanzNr)
            res.restaurantid = s.Read("bradavik_POSAPI_restaurant_id" & InstanzNr)
            res.username = s.Read("bradavik_POSAPI_restaurant_username" & InstanzNr)
            res.password = s.Read("bradavik_POSAPI_restaurant_password" & InstanzNr)
        End If


        Return res

    End Function

    Public Function GetWebClient(settings As TakeawaySettings) As WebClient
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

        Dim webClient As New System.Net.WebClient()
        webClient.Headers.Add("Apikey:" & settings.API_KEY)
        webClient.Encoding = System.Text.Encoding.UTF8

        ' Build the final credentials into Base64 format
        Dim user As String = settings.username
        Dim pass As String = settings.password
        Dim credentials As String = Convert.ToBase64String(System.Text.Encoding.ASCII.GetBytes(user + ":" + pass))
        webClient.Headers(HttpRequestHeader.Authorization) = "Basic " & credentials

        Return webClient
    End Function

    Private Function BuildStatusMsg(orderStatus As BradaVikOrderStatusMessage)
        Dim statusmsg As String = "{""id"":""@id"", ""status"":""@status"", ""key"":""@key"", ""text"":""@text""}"


        If orderStatus.status = BradaVikOrderStatus.confirmed_change_delivery_time Then
            statusmsg = "{""id"":""@id"", ""status"":""@status"", ""key"":""@key"", ""text"":""@text"", ""changedDeliveryTime"":""@changedDeliveryTime""}"
        End If

        statusmsg = statusmsg.Replace("@id", orderStatus.id)
        statusmsg = statusmsg.Replace("@status", orderStatus.status)
        statusmsg = statusmsg.Replace("@key", orderStatus.key)
        statusmsg = statusmsg.Replace("@text", orderStatus.text)
        statusmsg = statusmsg.Replace("@changedDeliveryTime", orderStatus.changedDeliveryTime)

        Return statusmsg
    End Function

    Public Function SetOrderStatus(sandbox As Boolean, instanzNr As String, order As BradaVikOrderStatusMessage) As String
        Dim settings As TakeawaySettings = GetConnectionSettings(sandbox, instanzNr)
        Return SetOrderStatus(settings, order)
    End Function

    Private Function SetOrderStatus(settings As TakeawaySettings, orderStatus As BradaVikOrderStatusMessage) As String
        Try

            ModuleLog.WriteLog("Lieferservice POSAPI SetOrderStatus")
            Dim statusmsg = BuildStatusMsg(orderStatus)
            ModuleLog.WriteLog("Send Status " & statusmsg)

            Dim webClient As WebClient = GetWebClient(settings)


            webClient.Headers.Add(HttpRequestHeader.ContentType, "application/json;charset=UTF-8")

            ModuleLog.WriteLog("Lieferservice POSAPI call " & settings.StatusUrl)
            Dim requestStream As Stream = webClient.OpenWrite(settings.StatusUrl)
            Dim postBytes = System.Text.Encoding.UTF8.GetBytes(statusmsg)
            requestStream.Write(postBytes, 0, postBytes.Length)
            requestStream.Close()

            Return "Lieferservice POSAPI SetOrderStatus OK"
        Catch ex As Exception
            Return "Lieferservice POSAPI SetOrderStatus FAILED " & ex.Message
        End Try

    End Function


    Private Async Function GetOrdersAsync(settings As TakeawaySettings) As Threading.Tasks.Task(Of String)

        Dim webClient = GetWebClient(settings)

        Dim url As String = settings.OrdersUrl
        url = url.Replace("<RestaurantId>", settings.restaurantid)
        ModuleLog.WriteLog("Lieferservice POSAPI call " & url)

        Return Await webClient.DownloadStringTaskAsync(url)
    End Function


    Public Async Function GetOrderAsFileAsync(sandbox As Boolean, instanzNr As String) As Threading.Tasks.Task(Of String)

        Dim settings As TakeawaySettings = GetConnectionSettings(sandbox, instanzNr)
        Dim s As String = Await GetOrdersAsync(settings)
        If s.Contains("") Then
            IO.File.WriteAllText("bradavik_tmp.json", s)
            Return "bradavik_tmp.json"
        Else
            Return Nothing
        End If


    End Function

End Class

Public Class TakeawaySettings
    ''' <summary>
    ''' This APIKey is used in combination with the restaurant its credentials and automatically generated per restaurant + platform. Keep it private. 
    ''' Found at connect.takeaway.com > Restaurant > Technical details.
    ''' <example>API-Key: &lt;api-key&gt;</example>
    ''' </summary>
    Public Property API_KEY As String
    ''' <summary>
    ''' This identifier is unique for every restaurant for the TakeawayStatic callback Json. Keep it private.
    ''' Essentially this is the external restaurant code which POS providers refer to.
    ''' Found at connect.takeaway.com > Restaurant > Technical details.
    ''' <example>restaurantid: text digits with capital letters</example>
    ''' </summary>
    Public Property restaurantid As String
    ''' <summary>
    ''' This username is used for authentication of this restaurant when polling or pushing orders. Keep it private. 
    ''' Found at connect.takeaway.com > Restaurant > Technical details.
    ''' <example>restaurant+123@example.com</example>
    ''' </summary>
    Public Property username As String
    ''' <summary>
    ''' This password is used for authentication of this restaurant when polling or pushing orders.
    ''' </summary>
    Public Property password As String
    ''' <summary>
    ''' URL for getting bradaVik Orders
    ''' </summary>
    Public Property OrdersUrl As String
    ''' <summary>
    ''' URL for set bradaVik Order Status
    ''' </summary>
    Public Property StatusUrl As String

End Class

''' <summary>
''' To close (or confirm, as we call it in our software) an order when it has been completed, you will need to set the order status to 'delivered' or 'picked up'. Takeaway.com or its representatives recommend setting the order status to the appropriate final position right when the order has arrived in the customer's hands. 
'''In case of a Delivery order this would be your Delivery guy when the order has been delivered to the customer and in case of a pickup order this would be when the customer has picked up the order.
''' </summary>
Public Class BradaVikOrderStatus
    ''' <summary>
    ''' status_update[status]=printed - Used for marking an order as 'printed' - this is sent automatically if you print bills via the takeaway.com tablet (used for advising request terms)
    ''' </summary>
    Public Const printed As String = "printed"
    ''' <summary>
    ''' confirmed_change_delivery_time=changed_delivery_time – Used when we change the delivery time of the order and inform the Takeaway's platform. Will be often used with payment processing.
    ''' </summary>
    Public Const confirmed_change_delivery_time As String = "confirmed_change_delivery_time"
    ''' <summary>
    ''' error=error message - Used when something goes wrong and the order cannot be handled - this will alert the service agents or the restaurant who will contact us to solve the system error 
    ''' </summary>
    Public Const error_ As String = "error"
    ''' <summary>
    ''' "kitchen" - Used if the restaurant is using a KDS system and the order has been updated on the display
    ''' </summary>
    Public Const kitchen As String = "kitchen"
    ''' <summary>
    ''' Used when the order is on its way to the client's address. We will show the customer the status of the delivery as ‘in delivery’ on the app and our consumer website.
    ''' </summary>
    Public Const in_delivery As String = "in_delivery"
    ''' <summary>
    ''' Used when the order has been delivered or is ready to get picked up by a courier..
    ''' </summary>
    Public Const delivered As String = "delivered"

End Class
Public Class BradaVikOrderStatusMessage

    ''' <summary>
    ''' This is the ID of the delivery network in which you have registered your restaurant.      
    ''' </summary>
    Public Property id As String
    ''' <summary>
    ''' When the restaurant gets an update you have also received a key back in your response for each order broadcast. This is a unique key for every order created from Takeaway which identifies an order so you can change the status of your specific order. 
    ''' </summary>
    Public Property key As String
    ''' <summary>
    ''' When you need to update your restaurant's status, please push the status message to the status url. This will trigger you as an outlet and this outlet will receive a request with the 'remote_order_code'. See also Creating an order
    ''' <example>picked_up = Used for marking an order as 'picked up' - this can be used when the order is collected by a courier  picked_up</example>
    ''' </summary>
    Public Property status As String
    Public Property changedDeliveryTime As String
    ''' <summary>
    ''' Statustext if other infos are needed. 
    ''' </summary>
    Public Property text As String

End Class
