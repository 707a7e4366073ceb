'//
'//The tests of MLightButton, through the button as a program uses it:
'//the looks are read from DrawToBitmap, the mouse is raised through the button's
'//own On... methods, as Windows Forms raises them.
'//
Public Class MLightButtonTests

#Region "Helpers"
    ''' <summary>
    ''' Finds the protected method on Control by name and invokes it on the button. Reflection
    ''' dispatches to the button's own override, as a real message would. A misspelt name makes
    ''' GetMethod return Nothing, and the call fails.
    ''' </summary>
    Private Shared Sub Raise(ByVal btn As Control, ByVal strMethod As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(strMethod, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(btn, New Object() {e})
    End Sub

    Private Shared Function Mouse(ByVal btnMouse As MouseButtons) As MouseEventArgs
        Return New MouseEventArgs(btnMouse, 1, 10, 10, 0)
    End Function

    ''' <summary>
    ''' DrawToBitmap runs the control's own painting without a shown form, so every look test can
    ''' read pixels of a plain new button.
    ''' </summary>
    Private Shared Function Shot(ByVal btn As Control) As Bitmap
        Dim bmp As New Bitmap(btn.Width, btn.Height)
        btn.DrawToBitmap(bmp, New Rectangle(0, 0, btn.Width, btn.Height))
        Return bmp
    End Function

    ''' <summary>
    ''' Checks red, green and blue each against the tolerance and ignores alpha. CInt makes the
    ''' subtraction an Integer one, so 10 - 200 gives -190, and Math.Abs gives 190.
    ''' </summary>
    Private Shared Function Near(ByVal c1 As Color, ByVal c2 As Color, ByVal intTolerance As Integer) As Boolean
        Return Math.Abs(CInt(c1.R) - c2.R) <= intTolerance AndAlso Math.Abs(CInt(c1.G) - c2.G) <= intTolerance _
            AndAlso Math.Abs(CInt(c1.B) - c2.B) <= intTolerance
    End Function

    '//The bounds of the pixels in the text colour, or Rectangle.Empty
    Private Shared Function TextBounds(ByVal bmp As Bitmap, ByVal colorText As Color) As Rectangle
        Dim rectText As Rectangle = Rectangle.Empty
        ' Each matching pixel is a 1 x 1 rectangle merged into the result, so matches at (3, 5)
        ' and (7, 9) give Rectangle(3, 5, 5, 5). A fill pixel within 8 of the text colour counts
        ' too, so a test's text colour must differ from the fill.
        For x As Integer = 0 To bmp.Width - 1
            For y As Integer = 0 To bmp.Height - 1
                If Near(bmp.GetPixel(x, y), colorText, 8) Then
                    rectText = If(rectText.IsEmpty, New Rectangle(x, y, 1, 1), Rectangle.Union(rectText, New Rectangle(x, y, 1, 1)))
                End If
            Next
        Next
        Return rectText
    End Function

    '//Top and bottom of the fill, the text colour found, as the look of a state
    Private Shared Sub AssertLook(ByVal btn As MLightButton, ByVal colorTop As Color, ByVal colorBottom As Color, ByVal colorText As Color)
        Dim bmp As Bitmap = Shot(btn)
        ' Row 3 and row Height - 4 (21 at a height of 25) lie inside the border, a few rows from
        ' the ends of the fill. A gradient there is near its end colours but not at them, and the
        ' tolerance of 48 allows for that.
        Assert.True(Near(bmp.GetPixel(10, 3), colorTop, 48), "top " & bmp.GetPixel(10, 3).ToString)
        Assert.True(Near(bmp.GetPixel(10, btn.Height - 4), colorBottom, 48), "bottom " & bmp.GetPixel(10, btn.Height - 4).ToString)
        Assert.False(TextBounds(bmp, colorText).IsEmpty, "no text in " & colorText.ToString)
    End Sub
#End Region

    <Fact()> _
    Public Sub NormalLookPaintsGradientBorderAndAlignedText()
        Dim btn As New MLightButton With {.Text = "OK", .ForeColor = Color.Red}
        ' The default size is 90 x 25, and the normal look is a white-to-silver gradient with text
        ' in ForeColor. Pixel (0, 12), halfway down the left edge, is the black border.
        Assert.Equal(New Size(90, 25), btn.Size)
        AssertLook(btn, Color.White, Color.Silver, Color.Red)
        Assert.Equal(Color.Black.ToArgb, Shot(btn).GetPixel(0, 12).ToArgb)

        ' The larger button gives the nine alignments room to land apart, and each one's text
        ' bounds are measured in turn.
        btn.Size = New Size(200, 80)
        Dim rects As New Dictionary(Of ContentAlignment, Rectangle)
        For Each align As ContentAlignment In [Enum].GetValues(GetType(ContentAlignment))
            btn.TextAlign = align
            rects(align) = TextBounds(Shot(btn), Color.Red)
        Next
        For Each strRow As String In {"Top", "Middle", "Bottom"}
            Dim rectLeft As Rectangle = rects([Enum].Parse(GetType(ContentAlignment), strRow & "Left"))
            Dim rectCenter As Rectangle = rects([Enum].Parse(GetType(ContentAlignment), strRow & "Center"))
            Dim rectRight As Rectangle = rects([Enum].Parse(GetType(ContentAlignment), strRow & "Right"))
            ' Left text must start 3 to 12 pixels in, and right text must end 5 to 17 pixels
            ' before the edge, since Right is exclusive. Left + Right is twice the centre, so 190
            ' to 210 keeps the centre within 5 pixels of 100.
            Assert.InRange(rectLeft.Left, 3, 12)
            Assert.InRange(rectRight.Right, 200 - 5 - 12, 200 - 5)
            Assert.InRange(rectCenter.Left + rectCenter.Right, 200 - 10, 200 + 10)
        Next
        For Each strColumn As String In {"Left", "Center", "Right"}
            Dim rectTop As Rectangle = rects([Enum].Parse(GetType(ContentAlignment), "Top" & strColumn))
            Dim rectMiddle As Rectangle = rects([Enum].Parse(GetType(ContentAlignment), "Middle" & strColumn))
            Dim rectBottom As Rectangle = rects([Enum].Parse(GetType(ContentAlignment), "Bottom" & strColumn))
            ' The same checks run down the columns: Top + Bottom of 70 to 90 keeps the middle
            ' text's centre within 5 pixels of 40.
            Assert.InRange(rectTop.Top, 3, 12)
            Assert.InRange(rectBottom.Bottom, 80 - 5 - 12, 80 - 5)
            Assert.InRange(rectMiddle.Top + rectMiddle.Bottom, 80 - 10, 80 + 10)
        Next
    End Sub

    <Fact()> _
    Public Sub MouseEnterPaintsHoverLookAndMouseLeaveGoesBack()
        Dim btn As New MLightButton With {.Text = "OK", .ForeColor = Color.Red, .ForeColorOver = Color.Lime}
        ' Hover turns the bottom orange and the text ForeColorOver, and leaving gives back the
        ' normal look.
        Raise(btn, "OnMouseEnter", EventArgs.Empty)
        AssertLook(btn, Color.White, Color.Orange, Color.Lime)
        Raise(btn, "OnMouseLeave", EventArgs.Empty)
        AssertLook(btn, Color.White, Color.Silver, Color.Red)
    End Sub

    <Fact()> _
    Public Sub LeftMouseDownPaintsPressedLookOnlyForTheLeftButton()
        Dim btn As New MLightButton With {.Text = "OK", .ForeColor = Color.Red, .ForeColorDown = Color.Yellow}
        ' A right press changes nothing. A left press gives a white-to-blue fill with
        ' ForeColorDown text, which a right release does not undo and only the left release ends.
        Raise(btn, "OnMouseDown", Mouse(MouseButtons.Right))
        AssertLook(btn, Color.White, Color.Silver, Color.Red)
        Raise(btn, "OnMouseDown", Mouse(MouseButtons.Left))
        AssertLook(btn, Color.White, Color.Blue, Color.Yellow)
        Raise(btn, "OnMouseUp", Mouse(MouseButtons.Right))
        AssertLook(btn, Color.White, Color.Blue, Color.Yellow)
        Raise(btn, "OnMouseUp", Mouse(MouseButtons.Left))
        AssertLook(btn, Color.White, Color.Silver, Color.Red)
    End Sub

    <Fact()> _
    Public Sub EnlargeGrowsOnMouseEnterAndRestoresOnLeaveAndLeftMouseUp()
        Dim btn As New MLightButton With {.Location = New Point(100, 100), .Enlarge = True}
        Raise(btn, "OnMouseEnter", EventArgs.Empty)
        '//4% of 90 is 3.6, rounded to 4 pixels on every side
        Assert.Equal(New Rectangle(96, 96, 98, 33), btn.Bounds)
        Raise(btn, "OnMouseLeave", EventArgs.Empty)
        Assert.Equal(New Rectangle(100, 100, 90, 25), btn.Bounds)

        ' A left release restores the size even though the pointer has not left.
        Raise(btn, "OnMouseEnter", EventArgs.Empty)
        Raise(btn, "OnMouseUp", Mouse(MouseButtons.Left))
        Assert.Equal(New Rectangle(100, 100, 90, 25), btn.Bounds)

        '//Turned on while the pointer is over it: nothing was saved, nothing is restored
        Dim btnLate As New MLightButton With {.Location = New Point(100, 100)}
        Raise(btnLate, "OnMouseEnter", EventArgs.Empty)
        btnLate.Enlarge = True
        Raise(btnLate, "OnMouseLeave", EventArgs.Empty)
        Assert.Equal(New Rectangle(100, 100, 90, 25), btnLate.Bounds)
    End Sub

    <Fact()> _
    Public Sub EnlargePercentTextDropsTheSignAndRounds()
        Dim btn As New MLightButton
        ' The sign is dropped, and 10.6 reads back as 11.
        btn.EnlargePercent = "-10"
        Assert.Equal("10", btn.EnlargePercent)
        btn.EnlargePercent = "10.6"
        Assert.Equal("11", btn.EnlargePercent)
    End Sub

    <Fact()> _
    Public Sub AssignedColourSetIsCopiedRepaintedAndAnnounced()
        Dim btn As New MLightButton With {.Text = "OK", .ForeColor = Color.Red}
        Dim btnOther As New MLightButton
        Dim intChanged As Integer
        AddHandler btn.BackColorInfoChanged, Sub(sender As Object) intChanged += 1
        Dim infoSolid As New clsBackColorInfo With {.BackColorType = clsBackColorInfo.BackColorTypeEnum.Solid, .ColorSolid = Color.Green}

        ' The same set goes to two buttons and is then changed, and neither button sees the
        ' change. Only btn's handler counts, so the one assignment to btn gives a count of 1.
        btn.BackColorInfo = infoSolid
        btnOther.BackColorInfoDown = infoSolid
        infoSolid.ColorSolid = Color.Purple
        Assert.Equal(1, intChanged)
        AssertLook(btn, Color.Green, Color.Green, Color.Red)
        Assert.Equal(Color.Green, btnOther.BackColorInfoDown.ColorSolid)

        ' Assigning Nothing keeps the green set and raises no event.
        btn.BackColorInfo = Nothing
        Assert.Equal(1, intChanged)
        AssertLook(btn, Color.Green, Color.Green, Color.Red)
    End Sub

    <Fact()> _
    Public Sub DisabledLookIsSolidSilverWithSlateGrayText()
        Dim btn As New MLightButton With {.Text = "OK", .Enabled = False}
        AssertLook(btn, Color.Silver, Color.Silver, Color.SlateGray)
    End Sub

    <Fact()> _
    Public Sub FocusedButtonGetsAFrameInForeColor()
        Using frmHost As New Form
            Dim btn As New MLightButton With {.ForeColor = Color.Red}
            ' The TextBox comes first in the tab order, so it holds the focus when the form is
            ' shown. The button needs a shown form to take focus. Pixel (45, 0) on the top edge is
            ' the black border until the button has focus, then a frame in ForeColor.
            frmHost.Controls.AddRange(New Control() {New TextBox, btn})
            frmHost.Show()
            Assert.Equal(Color.Black.ToArgb, Shot(btn).GetPixel(45, 0).ToArgb)
            btn.Focus()
            Assert.Equal(Color.Red.ToArgb, Shot(btn).GetPixel(45, 0).ToArgb)
        End Using
    End Sub

    <Fact()> _
    Public Sub AutoSizeSizesAsAStandardButton()
        Using frmHost As New Form
            Dim btnStandard As New Button With {.Text = "A caption much wider than ninety pixels", .AutoSize = True}
            Dim btn As New MLightButton With {.Text = btnStandard.Text}
            frmHost.Controls.AddRange(New Control() {btnStandard, btn})
            ' AutoSize is turned on after the button has a parent and text, and it must give the
            ' size that a standard Button with the same text gets.
            btn.AutoSize = True
            Assert.Equal(btnStandard.Size, btn.Size)
        End Using
    End Sub

    <Fact()> _
    Public Sub AboutReadsTheApplicationInfo()
        '//The runner's test domain has no entry assembly, so the Info of the library is read
        Assert.Equal("SellemexWin v1.0 by SellemexWin", New MLightButton().About)
    End Sub

    <Fact()> _
    Public Sub PaintErrorIsRaisedNotThrown()
        ' A height of 0 makes the painting fail, and the test expects ErrorOnPaint to carry the
        ' exception while DrawToBitmap returns. The bitmap is one pixel high because a Bitmap
        ' cannot have a height of 0.
        Dim btn As New MLightButton With {.Size = New Size(90, 0)}
        Dim exPaint As Exception = Nothing
        AddHandler btn.ErrorOnPaint, Sub(sender As Object, ex As Exception) exPaint = ex
        Using bmp As New Bitmap(90, 1)
            btn.DrawToBitmap(bmp, New Rectangle(0, 0, 90, 1))
        End Using
        Assert.NotNull(exPaint)
    End Sub

    <Fact()> _
    Public Sub EditorHandsTheEditedSetBackAndCancelChangesNothing()
        Dim btn As New MLightButton
        Dim propOver As PropertyDescriptor = TypeDescriptor.GetProperties(btn)("BackColorInfoOver")
        Dim editor As UITypeEditor = propOver.GetEditor(GetType(UITypeEditor))
        Dim blnOK As Boolean = True
        ' ShowDialog runs its own message loop, so Idle fires while the dialog waits. The handler
        ' takes the last open form as the dialog and sets the copy in its first control, the
        ' PropertyGrid, to solid red. It then clicks OK or Cancel as blnOK says.
        Dim handlerIdle As EventHandler = _
            Sub(sender As Object, e As EventArgs)
                '//Idle comes before the dialog is open, too
                If Application.OpenForms.Count = 0 Then Exit Sub
                Dim frmEdit As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                Dim info As clsBackColorInfo = CType(frmEdit.Controls(0), PropertyGrid).SelectedObject
                info.BackColorType = clsBackColorInfo.BackColorTypeEnum.Solid
                info.ColorSolid = Color.Red
                CType(If(blnOK, frmEdit.AcceptButton, frmEdit.CancelButton), Button).PerformClick()
            End Sub
        Assert.Equal(UITypeEditorEditStyle.Modal, editor.GetEditStyle(Nothing))

        AddHandler Application.Idle, handlerIdle
        Try
            Dim infoBefore As clsBackColorInfo = propOver.GetValue(btn)
            blnOK = False
            ' Cancel hands back the very object passed in, and the hover set is still the default
            ' gradient.
            Assert.Same(infoBefore, editor.EditValue(Nothing, Nothing, infoBefore))
            Assert.Equal(clsBackColorInfo.BackColorTypeEnum.Gradient, btn.BackColorInfoOver.BackColorType)

            blnOK = True
            ' OK hands back the edited copy, which SetValue assigns as the Properties window
            ' would, so the hover look below is solid red.
            propOver.SetValue(btn, editor.EditValue(Nothing, Nothing, propOver.GetValue(btn)))
        Finally
            ' Removing the handler keeps any later message loop from clicking a form's buttons.
            RemoveHandler Application.Idle, handlerIdle
        End Try
        Raise(btn, "OnMouseEnter", EventArgs.Empty)
        AssertLook(btn, Color.Red, Color.Red, btn.ForeColorOver)
    End Sub

    <Fact()> _
    Public Sub DesignerShowsAppearanceAndHidesBaseProperties()
        Dim btn As New MLightButton
        Dim props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(btn)
        ' The button's own properties show in the Appearance category.
        For Each strName As String In {"BackColorInfo", "BackColorInfoOver", "BackColorInfoDown", "ForeColorOver", _
                                       "ForeColorDown", "Enlarge", "EnlargePercent", "About"}
            Assert.True(props(strName).IsBrowsable, strName)
            Assert.Equal("Appearance", props(strName).Category)
        Next
        For Each strName As String In {"AutoEllipsis", "BackColor", "BackgroundImage", "BackgroundImageLayout", "Image", _
                                       "ImageAlign", "ImageIndex", "ImageKey", "ImageList", "TextImageRelation", _
                                       "FlatAppearance", "FlatStyle", "UseVisualStyleBackColor", "UseMnemonic"}
            Assert.False(props(strName).IsBrowsable, strName)
        Next

        ' Hidden properties still take values, and reading them through a Button variable shows
        ' that the base button holds them.
        btn.BackColor = Color.Red
        btn.FlatStyle = FlatStyle.Flat
        btn.AutoEllipsis = True
        Dim btnBase As Button = btn
        Assert.Equal(Color.Red, btnBase.BackColor)
        Assert.Equal(FlatStyle.Flat, btnBase.FlatStyle)
        Assert.True(btnBase.AutoEllipsis)

        ' The class carries a toolbox bitmap attribute that yields an image.
        Dim attrToolbox As ToolboxBitmapAttribute = TypeDescriptor.GetAttributes(btn)(GetType(ToolboxBitmapAttribute))
        Assert.NotNull(attrToolbox.GetImage(btn))
    End Sub

End Class
