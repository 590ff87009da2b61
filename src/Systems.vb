''' <summary>
''' Fixes each system's number explicitly, 0 through 13. An out-of-range integer converted to
''' Systems is not rejected.
''' </summary>
Public Enum Systems
    bradavik = 0
    bradavikposapi = 1
    mjam = 2
    foodraum = 3
    essenservice = 4
    VIP = 5
    hungrylama = 6
    appsmart = 7
    ecaupo = 8
    apro = 9
    TalleLor = 10
    DeinRestaurant = 11
    takeawayposapi = 12
    Ninja = 13

End Enum
