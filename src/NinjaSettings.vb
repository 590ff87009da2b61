''' <summary>
''' Constant strings for the Ninja entries, each equal to its own name, with no credential or
''' sandbox names.
''' </summary>
Public Structure NinjaSettings
    Public Const Ninja_in As String = "Ninja_in"
    Public Const Ninja_api_url As String = "Ninja_api_url"
    Public Const Ninja_api_key As String = "Ninja_api_key"
    Public Const Ninja_restaurant_id As String = "Ninja_restaurant_id"
    Public Const Ninja_aktiv As String = "Ninja_aktiv"
End Structure
