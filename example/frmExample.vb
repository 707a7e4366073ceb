'//
'//The example host: a form with MLightButtons set the ways their properties
'//allow, and a PropertyGrid that stands in for a designer's Properties window.
'//Click a button to show its properties.
'//
Public Class frmExample
    Inherits Form

    Private _PropertyGrid As New PropertyGrid

    Public Sub New()
        Text = "MLightButton example"
        ClientSize = New Size(520, 330)

        Dim btnPlain As New MLightButton With {.Text = "As it comes"}
        Dim btnEnlarge As New MLightButton With {.Text = "Enlarge", .Enlarge = True}
        Dim btnOwn As New MLightButton With {.Text = "Own colours", _
            .ForeColorOver = Color.DarkGreen, .ForeColorDown = Color.White}
        Dim btnDisabled As New MLightButton With {.Text = "Disabled", .Enabled = False}

        btnOwn.BackColorInfo = New clsBackColorInfo With {.ColorSolid = Color.LightGreen, _
            .BackColorType = clsBackColorInfo.BackColorTypeEnum.Solid}

        Dim intTop As Integer = 30
        For Each btn As MLightButton In New MLightButton() {btnPlain, btnEnlarge, btnOwn, btnDisabled}
            btn.Location = New Point(40, intTop)
            intTop += 70
            AddHandler btn.Click, AddressOf ShowProperties
            Controls.Add(btn)
        Next

        _PropertyGrid.SetBounds(180, 10, 330, 310)
        _PropertyGrid.SelectedObject = btnPlain
        Controls.Add(_PropertyGrid)
    End Sub

    Private Sub ShowProperties(ByVal sender As Object, ByVal e As EventArgs)
        _PropertyGrid.SelectedObject = sender
    End Sub

    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New frmExample)
    End Sub

End Class
