''' <summary>The DeinRestaurant plugin (tab DeinRestaurant): the tests of RestaurantAdminTests (TalleLorTests.vb).</summary>
Public Class DeinRestaurantTests
    Inherits RestaurantAdminTests

    ''' <summary>
    ''' The shared tests get this plugin's name, the form field partner_id that names its branch,
    ''' and a URL.
    ''' </summary>
    Public Sub New()
        MyBase.New("DeinRestaurant", "partner_id", "https://deinrestaurant.bekacom.at/partner/app/v1/api/")
    End Sub

    ''' <summary>
    ''' The plugin's control and its polling timer for the shared tests.
    ''' </summary>
    Protected Overrides Function Plugin(form As FormStart) As UserControl
        Return form.UcDeinRestaurant1
    End Function

    Protected Overrides Function Timer(form As FormStart) As Timer
        Return form.UcDeinRestaurant1.TimerOnlineCheck
    End Function
End Class
