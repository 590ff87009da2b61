Imports IntraSell_Net_Base

''' <summary>
''' An order booked from a platform file, queued in FormStart.ListPopUps for its pop-up.
''' </summary>
Public Class ExternalOrder
    Public Property externalFile As String
    Public Property externalOrderId As String
    Public Property system As String
    Public Property intraSellOrder As dsVorgang.buchvorgangRow
    Public Property interfaceSchnittstelle As InterfaceSchnittstelle
End Class
