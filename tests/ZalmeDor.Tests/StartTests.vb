Imports IntraSell_DLL
Imports IntraSell_Net_Base

''' <summary>Start, the Settings tab's overview, closing and quitting, the sample pop-up, the Log tab.</summary>
Public Class StartTests
    ''' <summary>
    ''' VIP and APro are both switched off before each test, so that only the plugins a test
    ''' switches on get a tab.
    ''' </summary>
    Public Sub New()
        Init()
        For Each key In {"VIP_aktiv", "APro_aktiv"}
            Settings.Write(key, False)
        Next
    End Sub

    <Fact>
    Public Sub StartBringsUpTheDatabaseLoadsActivePluginsAndChecksNok()
        Dim vipIn = NewFolder("vip", "in")
        ' One request file is left in the VIP "nok" folder. At start the program must report it in
        ' the Achtung window as "1 nicht importierte Dateien".
        Dim nokFile = Path.Combine(NewFolder("vip", "nok").Replace("\", "/"), "4711.xml")
        File.WriteAllText(nokFile, "<request/>")
        Settings.Write("VIP_aktiv", True)
        Settings.Write("VIP_in", vipIn)

        Dim form = StartProgram()

        ' COUNT(*) comes back as a Long, so 1L is compared. The table exists once the start has
        ' brought the database up.
        Assert.Equal(1L, Scalar("SELECT COUNT(*) FROM information_schema.tables WHERE table_schema = @p0 AND table_name = 'buchVorgang'", DbName))
        Dim tabs = Ui(Function() form.TabControlPlugins.TabPages.Cast(Of TabPage).Select(Function(t) t.Name).ToList())
        Assert.Contains("TabPageVIP", tabs)
        Assert.DoesNotContain("TabPageAPro", tabs)
        ' The overview shows one view per plugin, 15 in all, whether a plugin is active or not.
        Assert.Equal(15, Ui(Function() form.UcSchnittstellenÜbersicht1.FlowLayoutPanel1.Controls.Count))
        Dim nok = OpenForms(Of Achtung).Single()
        Assert.Contains("1 nicht importierte Dateien", Ui(Function() nok.TextBoxText.Text))
    End Sub

    <Fact>
    Public Sub OverviewSwitchesAPluginOnAndOffAcrossRestarts()
        Dim form = StartProgram()
        Dim view = Ui(Function() form.UcSchnittstellenÜbersicht1.FlowLayoutPanel1.Controls.OfType(Of UcPluginView).Single(Function(v) v.GroupBox1.Text = "APro"))

        ' Ticking the box in the overview both stores the setting and adds the tab at once. The
        ' restarts check that the change persists, and that a second tick removes the tab for the
        ' next start.
        Click(view.CheckBoxAktivieren)

        Assert.True(Settings.ReadBoolean("APro_aktiv"))
        Assert.Contains("APro", Ui(Function() form.TabControlPlugins.TabPages.Cast(Of TabPage).Select(Function(t) t.Text).ToList()))
        form = StartProgram()
        Assert.True(Ui(Function() form.TabControlPlugins.TabPages.Contains(form.TabPageAPro)))
        view = Ui(Function() form.UcSchnittstellenÜbersicht1.FlowLayoutPanel1.Controls.OfType(Of UcPluginView).Single(Function(v) v.GroupBox1.Text = "APro"))
        Click(view.CheckBoxAktivieren)
        form = StartProgram()
        Assert.False(Ui(Function() form.TabControlPlugins.TabPages.Contains(form.TabPageAPro)))
    End Sub

    <Fact>
    Public Sub CloseMinimisesAndBeendenAsksTwiceThenQuits()
        Dim form = StartProgram()
        ' Schliessen only minimises the window and does not close it.
        Ui(Sub() Find(Of Button)(form, "Schliessen").PerformClick())
        Assert.True(WaitFor(Function() form.WindowState = FormWindowState.Minimized))
        Ui(Sub() form.WindowState = FormWindowState.Normal)
        Assert.True(WaitFor(Function() form.WindowState = FormWindowState.Normal))

        ' The click is posted with BeginInvoke because Beenden shows modal questions that would
        ' otherwise block the UI call. After the first Yes the form is still visible; only the
        ' second Yes quits and disposes it.
        Ui(Sub() form.BeginInvoke(Sub() form.ButtonBeenden.PerformClick()))
        Answer(DialogResult.Yes)
        Assert.True(Ui(Function() form.Visible))
        Answer(DialogResult.Yes)
        Assert.True(WaitFor(Function() form.IsDisposed))
    End Sub

    <Fact>
    Public Sub SamplePopUpAndLogTab()
        Dim form = StartProgram()
        ' Button1 shows the sample pop-up, whose text names "AR 123". The log tab has to show the
        ' entry that the form's load wrote.
        Ui(Sub() form.Button1.PerformClick())

        Dim popUp = OpenForms(Of PopUp).Single()
        Assert.Contains("AR 123", Ui(Function() popUp.Label.Text))
        Assert.Contains("FormStart_Load", Ui(Function() form.txtLog.Text))
    End Sub
End Class
