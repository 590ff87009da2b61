''' <summary>
''' Decides whether a description names a drink: it checks, ignoring case, whether the text contains
''' any keyword from the fixed list, so "Flasche Wein" gives True, while Nothing gives False.
''' </summary>
Public Module ModuleMWSTUtils

    Public Function IstGetraenk(bezeichnung As String) As Boolean
        If bezeichnung Is Nothing Then Return False
        Dim liste = "Cola,Fanta,Pepsi,Seven Up,Limonade,Red Bull,Dose,Soda,Wasser,Pago,Flasche,Eistee,Almdudler,Wein,Bier"
        For Each getränk In liste.Split(","c)
            If bezeichnung.ToLower.Contains(getränk.ToLower) Then
                Return True
            End If
        Next

        Return False
    End Function
End Module
