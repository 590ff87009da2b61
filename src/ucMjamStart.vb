''' <summary>
''' Start panel of the Mjam browser plugin; InstanzNr selects the instance's settings.
''' </summary>
Public Class ucMjamStart
    Inherits UserControl

    Public Property InstanzNr As String
End Class
