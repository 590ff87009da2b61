' Stand-in for the maker's forms (IntraSell_Net_Base.AbstractForm, PopUp; IntraSell_DLL.Achtung,
' Aktion), which can't be had: plain Windows Forms windows.
Namespace IntraSell_Net_Base
    ''' <summary>Base window: a close button that raises Verlassen, and a navigator bar.</summary>
    Public Class AbstractForm
        Inherits Form

        Protected WithEvents ButtonSchliessen As New Button With {.Text = "Schliessen", .Size = New Size(100, 28), .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
        Protected ParentBindingNavigator As New BindingNavigator(True) With {.Dock = DockStyle.Bottom}
        Protected ConnectionString As String

        Public Event Verlassen()

        Public Sub New()
            Controls.Add(ButtonSchliessen)
            Controls.Add(ParentBindingNavigator)
        End Sub

        ''' <summary>
        ''' Mono leaves a tab control's newly selected page hidden when the selected page is removed;
        ''' selecting it again shows it.
        ''' </summary>
        Protected Overrides Sub OnLoad(e As EventArgs)
            For Each tc In TabControls(Me)
                AddHandler tc.ControlRemoved, Sub() BeginInvoke(Sub()
                                                                     Dim i = Math.Min(Math.Max(tc.SelectedIndex, 0), tc.TabCount - 1)
                                                                     tc.SelectedIndex = -1
                                                                     tc.SelectedIndex = i
                                                                 End Sub)
            Next
            MyBase.OnLoad(e)
        End Sub

        Private Shared Function TabControls(c As Control) As IEnumerable(Of TabControl)
            Return c.Controls.OfType(Of TabControl).Concat(c.Controls.Cast(Of Control).SelectMany(Function(x) TabControls(x)))
        End Function

        ''' <summary>Sets the connection the window works on.</summary>
        Public Sub SetConnection(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Private Sub ButtonSchliessen_Click(sender As Object, e As EventArgs) Handles ButtonSchliessen.Click
            RaiseEvent Verlassen()
        End Sub
    End Class

    ''' <summary>A small window at the bottom right that shows a new order.</summary>
    Public Class PopUp
        Inherits Form

        Public ReadOnly Label As New Label With {.Dock = DockStyle.Fill, .Font = New Font(FontFamily.GenericSansSerif, 11), .Padding = New Padding(6)}

        Public Sub New()
            FormBorderStyle = FormBorderStyle.FixedToolWindow
            StartPosition = FormStartPosition.Manual
            Size = New Size(380, 170)
            TopMost = True
            ShowInTaskbar = False
            Controls.Add(Label)
        End Sub

        Public Shared Function ShowPopUp(system As String, woher As String, typ As String, nummer As Integer, text As String, icon As Bitmap) As PopUp
            Dim p As New PopUp
            p.Text = "Neue Bestellung " & system
            p.Label.Text = $"{typ} {nummer}{vbCrLf}{woher}{vbCrLf}{text}"
            p.Label.Image = icon
            p.Label.ImageAlign = ContentAlignment.TopRight
            Dim area = Screen.PrimaryScreen.WorkingArea
            p.Location = New Point(area.Right - p.Width, area.Bottom - p.Height * (1 + Application.OpenForms.OfType(Of PopUp).Count() Mod 4))
            p.Show()
            Return p
        End Function
    End Class
End Namespace

Namespace IntraSell_DLL
    ''' <summary>The action a notice offers as a button.</summary>
    Public Class Aktion
        Public Property ButtonText As String
    End Class

    ''' <summary>A notice window with a title, a text and an optional action button.</summary>
    Public Class Achtung
        Inherits Form

        Public ReadOnly LabelTitel As New Label With {.Dock = DockStyle.Top, .Height = 30, .Font = New Font(FontFamily.GenericSansSerif, 12, FontStyle.Bold)}
        Public ReadOnly TextBoxText As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical}
        Public WithEvents ButtonAktion As New Button With {.Dock = DockStyle.Bottom, .Height = 32, .Visible = False}
        Private aktion As Aktion

        Public Event OnAktion(ByRef aktion As Aktion)

        Public Sub New()
            Size = New Size(520, 300)
            StartPosition = FormStartPosition.CenterScreen
            Controls.Add(TextBoxText)
            Controls.Add(ButtonAktion)
            Controls.Add(LabelTitel)
        End Sub

        Public Sub ShowMessage(title As String, text As String, Optional aktion As Aktion = Nothing)
            Me.Text = title
            LabelTitel.Text = title
            TextBoxText.Text = text
            Me.aktion = aktion
            ButtonAktion.Visible = aktion IsNot Nothing
            If aktion IsNot Nothing Then ButtonAktion.Text = aktion.ButtonText
        End Sub

        Public Sub ShowError(title As String, text As String, aktion As Aktion)
            ShowMessage(title, text, aktion)
            LabelTitel.ForeColor = Color.Red
        End Sub

        Private Sub ButtonAktion_Click(sender As Object, e As EventArgs) Handles ButtonAktion.Click
            RaiseEvent OnAktion(aktion)
            Close()
        End Sub
    End Class
End Namespace
