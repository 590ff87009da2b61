''' <summary>
''' Constant strings, each equal to its own name, under VIP and WEBORDER prefixes, including one for
''' a logo file name.
''' </summary>
Public Structure WeboderProSettings
    Public Const VIP_in As String = "VIP_in"

    Public Const VIP_api_url As String = "VIP_api_url"
    Public Const VIP_restaurant_id As String = "VIP_restaurant_id"
    Public Const VIP_aktiv As String = "VIP_aktiv"


    Public Const VIPORDER_AKTIV As String = "VIPORDER_AKTIV"


    Public Const WEBORDER_LOGO_FILENAME As String = "WEBORDER_LOGO_FILENAME"


End Structure
