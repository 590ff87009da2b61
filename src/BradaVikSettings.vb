''' <summary>
''' Constant strings for the bradavik POS API entries, each equal to its own name. A Structure
''' holding only Const members carries no instance data, so callers reach each text through the type
''' name instead of repeating literals.
''' </summary>
Public Structure BradaVikSettings
    Public Const bradavik_POSAPI_in As String = "bradavik_POSAPI_in"
    Public Const bradavik_POSAPI_aktiv As String = "bradavik_POSAPI_aktiv"

    Public Const bradavik_POSAPI_restaurant_id As String = "bradavik_POSAPI_restaurant_id"
    Public Const bradavik_POSAPI_restaurant_username As String = "bradavik_POSAPI_restaurant_username"
    Public Const bradavik_POSAPI_restaurant_password As String = "bradavik_POSAPI_restaurant_password"

    Public Const bradavik_POSAPI_api_key As String = "bradavik_POSAPI_api_key"
    Public Const bradavik_POSAPI_api_url As String = "bradavik_POSAPI_api_url"

    Public Const bradavik_POSAPI_sandbox As String = "bradavik_POSAPI_sandbox"
End Structure
