''' <summary>
''' Names the setting keys for each ordering platform as string constants, so code can refer to a
''' key by constant instead of retyping the literal. All constants but one have a value identical to
''' their own name. Four of the five sets share a pattern: input location, active flag, restaurant
''' identifier, username, password, API URL and sandbox switch. BradaVik and DeliveryHero also have
''' an API key. VIP has a different shape.
''' </summary>
Public Structure BradaVikSettings
    Public Const bradavik_POSAPI_in As String = "bradavik_POSAPI_in" '(in Env \ ZIP)
    Public Const bradavik_POSAPI_aktiv As String = "bradavik_POSAPI_aktiv"
    Public Const bradavik_POSAPI_restaurant_id As String = "bradavik_POSAPI_restaurant_id"
    Public Const bradavik_POSAPI_restaurant_username As String = "bradavik_POSAPI_restaurant_username"
    Public Const bradavik_POSAPI_restaurant_password As String = "bradavik_POSAPI_restaurant_password"
    Public Const bradavik_POSAPI_api_key As String = "bradavik_POSAPI_api_key"
    Public Const bradavik_POSAPI_api_url As String = "bradavik_POSAPI_api_url"
    Public Const bradavik_POSAPI_sandbox As String = "bradavik_POSAPI_sandbox"
End Structure

''' <summary>
''' Unlike the BradaVik and DeliveryHero sets, this set has no api_key entry.
''' </summary>
Public Structure ECaupoSettings
    Public Const ecaupo_in As String = "ecaupo_in" '(in Env \ ZIP)
    Public Const ecaupo_aktiv As String = "ecaupo_aktiv"
    Public Const ecaupo_restaurant_id As String = "ecaupo_restaurant_id"
    Public Const ecaupo_restaurant_username As String = "ecaupo_restaurant_username"
    Public Const ecaupo_restaurant_password As String = "ecaupo_restaurant_password"
    Public Const ecaupo_api_url As String = "ecaupo_api_url"
    Public Const ecaupo_sandbox As String = "ecaupo_sandbox"
End Structure

''' <summary>
''' This set has the same seven keys as ECaupoSettings under the hungrylama_ prefix, so it also has
''' no api_key entry.
''' </summary>
Public Structure HungryLamaSettings
    Public Const hungrylama_in As String = "hungrylama_in" '(in Env \ ZIP)
    Public Const hungrylama_aktiv As String = "hungrylama_aktiv"
    Public Const hungrylama_restaurant_id As String = "hungrylama_restaurant_id"
    Public Const hungrylama_restaurant_username As String = "hungrylama_restaurant_username"
    Public Const hungrylama_restaurant_password As String = "hungrylama_restaurant_password"
    Public Const hungrylama_api_url As String = "hungrylama_api_url"
    Public Const hungrylama_sandbox As String = "hungrylama_sandbox"
End Structure

''' <summary>
''' VIP has no username, password, api_key or sandbox keys, and two of its keys carry no VIP_
''' prefix.
''' </summary>
Public Structure VIPSettings
    Public Const VIP_in As String = "VIP_in" '(in Env \ ZIP)
    Public Const VIP_api_url As String = "VIP_api_url" '(in Env \ ZIP)
    Public Const VIP_restaurant_id As String = "VIP_restaurant_id" '(in Env \ ZIP)
    Public Const VIP_aktiv As String = "VIP_aktiv" '(in Env \ ZIP)
    ''' <summary>
    ''' This is a second active-style key next to VIP_aktiv. Its value is written in capitals
    ''' without the VIP_ prefix.
    ''' </summary>
    Public Const VIPORDER_AKTIV As String = "VIPORDER_AKTIV" 'JA \ NEIN
    Public Const WEBORDER_LOGO_FILENAME As String = "WEBORDER_LOGO_FILENAME" '(in Env \ ZIP)
End Structure

''' <summary>
''' This set follows the eight-key BradaVik layout, including api_key, under the
''' DeliveryHero_POSPLUGIN_ prefix.
''' </summary>
Public Structure DeliveryHeroSettings
    Public Const DeliveryHero_POSPLUGIN_in As String = "DeliveryHero_POSPLUGIN_in" '(in Env \ ZIP)
    Public Const DeliveryHero_POSPLUGIN_aktiv As String = "DeliveryHero_POSPLUGIN_aktiv"
    ''' <summary>
    ''' The constant is named remote_id, but its value is the key
    ''' DeliveryHero_POSPLUGIN_restaurant_id, in line with the restaurant_id keys of the other sets.
    ''' </summary>
    Public Const DeliveryHero_POSPLUGIN_remote_id As String = "DeliveryHero_POSPLUGIN_restaurant_id"
    Public Const DeliveryHero_POSPLUGIN_restaurant_username As String = "DeliveryHero_POSPLUGIN_restaurant_username"
    Public Const DeliveryHero_POSPLUGIN_restaurant_password As String = "DeliveryHero_POSPLUGIN_restaurant_password"
    Public Const DeliveryHero_POSPLUGIN_api_key As String = "DeliveryHero_POSPLUGIN_api_key"
    Public Const DeliveryHero_POSPLUGIN_api_url As String = "DeliveryHero_POSPLUGIN_api_url"
    Public Const DeliveryHero_POSPLUGIN_sandbox As String = "DeliveryHero_POSPLUGIN_sandbox"
End Structure
