''' <summary>
''' Shows one 400x100 UcPluginView tile in the flow panel for each LadePlugin call, and passes each
''' tile's AktiviertChanged event on unchanged as its own event.
''' </summary>
Public Class UcSchnittstellenÜbersicht

    Public Event AktiviertChanged(plugin As InterfaceSchnittstelle, aktiv As Boolean)

    Public Sub LadePlugin(plugin As InterfaceSchnittstelle)
        Dim vorlage = New UcPluginView
        vorlage.Height = 100
        vorlage.Width = 400
        vorlage.LadePlugin(plugin)
        FlowLayoutPanel1.Controls.Add(vorlage)

        AddHandler vorlage.AktiviertChanged, AddressOf AktivertChanged

    End Sub

    Private Sub AktivertChanged(plugin As InterfaceSchnittstelle, aktiv As Boolean)
        RaiseEvent AktiviertChanged(plugin, aktiv)
    End Sub
End Class
