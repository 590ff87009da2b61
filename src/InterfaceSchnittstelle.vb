' Contract each connected interface implements: loading, file checks, a popup icon, an active
' flag, and notice of an imported order.
Imports System.Drawing
Imports IntraSell_Net_Base

Public Interface InterfaceSchnittstelle

    Sub Lade()
    Sub FileImportCheck()
    Sub FileNOKCheck()

    Function PopUpIcon() As Bitmap
    Function IsAktiv() As Boolean

    Sub SetAktiv(ByVal aktiv As Boolean)


    ''' <summary>
    ''' meldet eine neue Bestellung
    ''' </summary>
    Sub OrderImportiert(ByVal letzteNeueBestellung As dsVorgang.buchvorgangRow)


End Interface
