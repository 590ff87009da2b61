''' <summary>
''' Lists ordering systems with implicit values 0 (bradavik) through 10 (TalleLor). Inserting a
''' member renumbers every member after it.
''' </summary>
Public Enum Systems
    bradavik
    bradavikposapi
    mjam
    foodraum
    essenservice
    VIP
    hungrylama
    appsmart
    ecaupo
    apro
    TalleLor
End Enum
