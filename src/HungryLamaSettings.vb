''' <summary>
''' Constant strings for the hungrylama entries, each equal to its own name. Like the ecaupo set, it
''' has credentials, an API URL and sandbox, with no API key.
''' </summary>
Public Structure HungryLamaSettings
    Public Const hungrylama_in As String = "hungrylama_in"
    Public Const hungrylama_aktiv As String = "hungrylama_aktiv"
    Public Const hungrylama_restaurant_id As String = "hungrylama_restaurant_id"
    Public Const hungrylama_restaurant_username As String = "hungrylama_restaurant_username"
    Public Const hungrylama_restaurant_password As String = "hungrylama_restaurant_password"
    Public Const hungrylama_api_url As String = "hungrylama_api_url"
    Public Const hungrylama_sandbox As String = "hungrylama_sandbox"
End Structure
