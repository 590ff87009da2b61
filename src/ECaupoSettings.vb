''' <summary>
''' Constant strings for the ecaupo entries, each equal to its own name. It covers credentials, an
''' API URL and sandbox but has no API key name.
''' </summary>
Public Structure ECaupoSettings
    Public Const ecaupo_in As String = "ecaupo_in"
    Public Const ecaupo_aktiv As String = "ecaupo_aktiv"

    Public Const ecaupo_restaurant_id As String = "ecaupo_restaurant_id"



    Public Const ecaupo_restaurant_username As String = "ecaupo_restaurant_username"
    Public Const ecaupo_restaurant_password As String = "ecaupo_restaurant_password"
    Public Const ecaupo_api_url As String = "ecaupo_api_url"

    Public Const ecaupo_sandbox As String = "ecaupo_sandbox"
End Structure
