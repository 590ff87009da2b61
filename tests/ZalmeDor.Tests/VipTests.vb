Imports IntraSell_Net_Base

''' <summary>The VIP (weborder.pro) plugin: its folder watcher, "Importiere Datei" and "Test Confirm".</summary>
Public Class VipTests
    Implements IDisposable
    Private ReadOnly folderIn As String
    ''' <summary>
    ''' One program start per test instance.
    ''' </summary>
    Private ReadOnly form As FormStart

    Public Sub New()
        Init()
        ' Mono's own watcher does not see paths written with backslashes; stubs/zalmedor.sh runs the program so too.
        Environment.SetEnvironmentVariable("MONO_MANAGED_WATCHER", "1")
        folderIn = NewFolder("vipw", "in")
        Settings.Write("VIP_aktiv", True)
        ' Written without a trailing backslash, unlike the restaurant plugins' in folder.
        Settings.Write("VIP_in", folderIn)
        Settings.Write("VIP_restaurant_id", "4711")
        form = StartProgram()
        ' Clears earlier pop-ups, so the PopUp checks below count only this test's.
        CloseAll(Of PopUp)()
    End Sub

    ''' <summary>Pop-ups are no taskbar windows, so a restart of the program leaves them open.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll(Of PopUp)()
    End Sub

    <Fact>
    Public Sub FileDroppedIntoVipInIsBookedByTheWatcher()
        ' No tick or click follows, so only the folder watcher can pick this file up.
        WriteOrder(folderIn, "2001", OrderXml())

        ' A pop-up is the first visible sign of the booking; the wait lasts at most 15 seconds.
        Assert.True(WaitFor(Function() OpenForms(Of PopUp).Any(), 15))
        Assert.Equal(1L, Scalar("SELECT COUNT(*) FROM buchVorgang WHERE Woher = 'VIP:orderid:2001'"))
        ' The booked file is moved from in to its ok sibling.
        Assert.True(File.Exists(folderIn.Replace("\in", "\ok").Replace("\", "/") & "/2001.xml"))
    End Sub

    <Fact>
    Public Sub ImportiereDateiBooksTheChosenFile()
        Dim chosen = Path.Combine(NewFolder("vipw", "chosen").Replace("\", "/"), "2002.xml")
        File.WriteAllText(chosen, OrderXml())

        ' BeginInvoke queues the click, so Ui returns while the modal Open dialog runs on the UI
        ' thread. A direct PerformClick would block until the dialog closed.
        Ui(Sub() form.BeginInvoke(Sub() form.UcVIP1.ButtonImportfile.PerformClick()))
        Assert.True(WaitFor(Function() Application.OpenForms.Cast(Of Form).Any(Function(f) f.Modal AndAlso f.Text = "Open")))
        Ui(Sub()
               Dim dialog = Application.OpenForms.Cast(Of Form).Single(Function(f) f.Modal AndAlso f.Text = "Open")
               ' The dialog's only editable combo box is its file name field.
               dialog.Controls.OfType(Of ComboBox).Single(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = chosen
               Find(Of Button)(dialog, "Open").PerformClick()
           End Sub)

        Assert.True(WaitFor(Function() CLng(Scalar("SELECT COUNT(*) FROM buchVorgang WHERE Woher = 'VIP:orderid:2002'")) = 1))
        ' Casting to DOUBLE drops trailing zeros, so quantity and gross price read 2 and 9.9.
        Assert.Equal("Pizza Margherita 2 9.9", Scalar("SELECT CONCAT_WS(' ', Bezeichnung, CAST(Stk AS DOUBLE), CAST(Preis_Brutto AS DOUBLE)) FROM `buchvorgang-artikel` a JOIN buchVorgang v USING (Typ, Nummer) WHERE v.Woher = 'VIP:orderid:2002' AND ID = 1"))
        Assert.Equal("Huber|Hauptstraße 5|21.4000", Scalar("SELECT CONCAT_WS('|', a.Name, LEFT(a.Adresse, 13), v.SummeBrutto) FROM buchVorgang v JOIN ofAdressen a ON a.IDNR = v.KundNr WHERE v.Woher = 'VIP:orderid:2002'"))
        ' A chosen file stays where it is, and this import opens no pop-up.
        Assert.True(File.Exists(chosen))
        Assert.Empty(OpenForms(Of PopUp))
    End Sub

    <Fact>
    Public Sub TestConfirmOnlyLogsThatVipStatusIsNoLongerSent()
        ' Test Confirm only writes to the log, and both lines below must appear.
        Ui(Sub() form.UcVIP1.ButtonConfirm.PerformClick())

        Dim log = Ui(Function() form.txtLog.Text)
        Assert.Contains("SendOrderStatus orderID :3_20190906_205325.xml Info: 15 Status: ZUGESTELLT", log)
        Assert.Contains("VIPConfirm in BradaVik client ist NICHT mehr aktiv!", log)
    End Sub
End Class
