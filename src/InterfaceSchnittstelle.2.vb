''' <summary>
''' Contract for a component that loads, checks imported and rejected files, supplies a popup icon,
''' keeps an active flag and reacts to an imported order.
''' </summary>
Public Interface InterfaceSchnittstelle

    Sub Lade()

    Sub FileImportCheck()
    Sub FileNOKCheck()

    Function PopUpIcon() As Drawing.Bitmap

    Function IsAktiv() As Boolean
    Sub SetAktiv(aktiv As Boolean)

    Sub OrderImportiert(letzteNeueBestellung As IntraSell_Net_Base.dsVorgang.buchvorgangRow)
End Interface
