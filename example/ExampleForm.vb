''' <summary>
''' A host form for OzProgressBar: one bar over the third panel of a status bar, and one with a
''' prompt and the percentage on the form. A timer takes both from Minimum to Maximum.
''' </summary>
Public Class ExampleForm
    Inherits Form

    Private _StatusBar As New StatusBar
    Private _PanelBar As New OzProgressBar.OzProgressBar
    Private _FormBar As New OzProgressBar.OzProgressBar
    Private WithEvents _Timer As New Timer

    Public Shared Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New ExampleForm)
    End Sub

    Public Sub New()
        Text = "OzProgressBar example"
        ClientSize = New Size(460, 120)

        _FormBar.SetBounds(10, 20, 440, 29)
        _FormBar.PromptText = "Working..."
        _FormBar.ShowPercentage = True
        _FormBar.BorderType = OzProgressBar.OzProgressBar.BorderTypeConstants.Sunken

        _StatusBar.ShowPanels = True
        _StatusBar.Panels.Add(New StatusBarPanel With {.Text = "Ready", .Width = 100})
        _StatusBar.Panels.Add(New StatusBarPanel With {.Text = "Progress:", .Width = 150})
        _StatusBar.Panels.Add(New StatusBarPanel With {.Width = 200})

        ' Controls added first are in front, so the panel bar covers the status bar.
        Controls.AddRange(New Control() {_PanelBar, _FormBar, _StatusBar})
        _PanelBar.StatusBarPanel = _StatusBar.Panels(2)

        _Timer.Interval = 50
        _Timer.Start()
    End Sub

    Private Sub _Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _Timer.Tick
        ' Both bars have the same range, so they reach Maximum on the same tick.
        _PanelBar.Value += 1
        _FormBar.Value += 1
        If _FormBar.Value = _FormBar.Maximum Then _Timer.Stop()
    End Sub
End Class
