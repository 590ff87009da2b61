''' <summary>
''' Constant strings for the DeliveryHero plugin entries, each equal to its own name with one
''' exception: DeliveryHero_POSPLUGIN_remote_id holds the text ending in restaurant_id. Any code
''' using that constant therefore reads or writes under the restaurant_id text.
''' </summary>
Public Structure DeliveryHeroSettings
    Public Const DeliveryHero_POSPLUGIN_in As String = "DeliveryHero_POSPLUGIN_in"
    Public Const DeliveryHero_POSPLUGIN_aktiv As String = "DeliveryHero_POSPLUGIN_aktiv"
    Public Const DeliveryHero_POSPLUGIN_remote_id As String = "DeliveryHero_POSPLUGIN_restaurant_id"

    Public Const DeliveryHero_POSPLUGIN_restaurant_username As String = "DeliveryHero_POSPLUGIN_restaurant_username"
    Public Const DeliveryHero_POSPLUGIN_restaurant_password As String = "DeliveryHero_POSPLUGIN_restaurant_password"


    Public Const DeliveryHero_POSPLUGIN_api_key As String = "DeliveryHero_POSPLUGIN_api_key"
    Public Const DeliveryHero_POSPLUGIN_api_url As String = "DeliveryHero_POSPLUGIN_api_url"
    Public Const DeliveryHero_POSPLUGIN_sandbox As String = "DeliveryHero_POSPLUGIN_sandbox"
End Structure
