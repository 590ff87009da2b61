''' <summary>
''' Constant strings for the takeaway POS API, each equal to its own name. It has separate
''' restaurant id and remote id names but no sandbox or credential names.
''' </summary>
Public Structure TakeawaySettingsPOSAPI
    Public Const takeaway_POSAPI_in As String = "takeaway_POSAPI_in"
    Public Const takeaway_POSAPI_aktiv As String = "takeaway_POSAPI_aktiv"

    Public Const takeaway_POSAPI_restaurant_id As String = "takeaway_POSAPI_restaurant_id"

    Public Const takeaway_POSAPI_remote_id As String = "takeaway_POSAPI_remote_id"

    Public Const takeaway_POSAPI_api_key As String = "takeaway_POSAPI_api_key"
    Public Const takeaway_POSAPI_api_url As String = "takeaway_POSAPI_api_url"
End Structure
