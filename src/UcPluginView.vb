Public Class UcPluginView
    Private plugin As InterfaceSchnittstelle

    Public Event AktiviertChanged(schnittstelle As InterfaceSchnittstelle, aktiv As Boolean)

    Friend Sub LadePlugin(_plugin As InterfaceSchnittstelle)
        plugin = _plugin
        PictureBoxLogo.BackgroundImage = _plugin.PopUpIcon
        ' The group title is the plugin's type text with "ZalmeDor.uc" removed, so
        ' "ZalmeDor.ucShop" shows as "Shop".
        GroupBox1.Text = _plugin.ToString.Replace("ZalmeDor.uc", "")
        CheckBoxAktivieren.Checked = _plugin.IsAktiv

    End Sub

    ''' <summary>
    ''' Handles Click, not CheckedChanged, so setting Checked in LadePlugin neither calls SetAktiv
    ''' nor raises AktiviertChanged.
    ''' </summary>
    Private Sub CheckBoxAktivieren_Click(sender As Object, e As EventArgs) Handles CheckBoxAktivieren.Click
        plugin.SetAktiv(CheckBoxAktivieren.Checked)
        RaiseEvent AktiviertChanged(plugin, CheckBoxAktivieren.Checked)

    End Sub
End Class
