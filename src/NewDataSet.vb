''' <summary>
''' Empty class with only a parameterless constructor and no state.
''' </summary>
Friend Class NewDataSet

    Public Sub New()
    End Sub

End Class
