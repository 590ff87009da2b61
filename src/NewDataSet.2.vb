' Friend class with only an empty parameterless constructor and no data.
Option Strict Off
Option Explicit On

Friend Class NewDataSet

    Public Sub New()
    End Sub

End Class
