''' <summary>
''' Shows one plugin's logo, title and active flag; LadePlugin must run before any click, because
''' the click handler writes through the stored plugin.
''' </summary>
Public Class UcPluginView
    Dim plugin As InterfaceSchnittstelle

    Friend Sub LadePlugin(_plugin As InterfaceSchnittstelle)
        plugin = _plugin
        PictureBoxLogo.BackgroundImage = _plugin.PopUpIcon()
        ' Removes the prefix wherever it occurs, e.g. "ZalmeDor.ucX" shows as "X".
        GroupBox1.Text = _plugin.ToString().Replace("ZalmeDor.uc", "")
        CheckBoxAktivieren.Checked = _plugin.IsAktiv()
    End Sub
    Private Sub CheckBoxAktivieren_Click(sender As Object, e As EventArgs) Handles CheckBoxAktivieren.Click
        ' Click fires after the box toggles, so the new state is passed.
        plugin.SetAktiv(CheckBoxAktivieren.Checked)
    End Sub
End Class
