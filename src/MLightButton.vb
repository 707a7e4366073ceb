' Draws a Windows Forms button entirely in its own Paint handler, filling the background from one
' of four clsBackColorInfo objects chosen by the mouse state and the Enabled flag. The mouse
' handlers record that state in _ButtonStatus and call Invalidate, and Paint reads it back to pick
' the fill and text brush, then draws the borders, the text placed by SetTextAlign, and a focus
' frame. When Enlarge is on, entering the button saves its location and size in _SpaceButton and
' grows it around its centre. Leaving, or a left mouse-up, puts the saved values back once. The
' public colour setters copy into the objects made in New, so those objects must exist before any
' setter runs.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Timers


''' <summary>
''' The designer selects BackColorInfo first in the Properties window and generates a
''' BackColorInfoChanged handler when the control is double-clicked.
''' </summary>
<System.Drawing.ToolboxBitmap(GetType(Sellemex.Win.MLightButton), "MLightButton.bmp")> _
<AttributeUsage(AttributeTargets.All)> _
<DefaultEvent("BackColorInfoChanged"), _
    DefaultProperty("BackColorInfo")> _
Public Class MLightButton
    Inherits System.Windows.Forms.Button

#Region "Events"
    ''' <summary>
    ''' Each of the three Changed events is raised only by its matching property setter, after the
    ''' copy and the repaint request, and passes the button itself as sender.
    ''' </summary>
    Public Event BackColorInfoChanged(ByVal sender As Object)
    Public Event BackColorInfoOverChanged(ByVal sender As Object)
    Public Event BackColorInfoDownChanged(ByVal sender As Object)
    ''' <summary>
    ''' The Paint handler catches every exception and reports it here instead of letting it escape
    ''' from painting.
    ''' </summary>
    Public Event ErrorOnPaint(ByVal sender As Object, ByVal ex As Exception)
    ''' <summary>
    ''' Raised from the constructor's Catch block when building the default colour objects fails.
    ''' </summary>
    Public Event ErrorOnInit(ByVal sender As Object, ByVal ex As Exception)
#End Region

#Region "Variables/Properties"

    '//
    '//The idea here is that if you do not set any new information, the default color
    '//will appear for the button. However, you Setup BackColorInfo (and its siblings).
    '//Note that this information can be used and reused for other controls.
    '//
    Private _BackColorInfo As clsBackColorInfo
    Private _BackColorInfoOver As clsBackColorInfo
    Private _BackColorInfoDown As clsBackColorInfo
    ''' <summary>
    ''' Used only when Enabled is False. No property exposes it, so the solid Silver fill set in New
    ''' is what a disabled button always shows.
    ''' </summary>
    Private _BackColorInfoDisabled As clsBackColorInfo


    ''' <summary>
    ''' Pixel margins used by SetTextAlign for left, top, right and bottom alignment and by
    ''' GetTextWithEllipsis to size the text area. New sets them to 3, 3, 5 and 5, and no property
    ''' changes them.
    ''' </summary>
    Private _TextOffsetLeft As Integer
    Private _TextOffsetTop As Integer
    Private _TextOffsetRight As Integer
    Private _TextOffsetBottom As Integer

    '//
    '//Information about the button status
    '//
    Private Enum ButtonStatusEnum
        ''' <summary>
        ''' Paint has a case only for Normal, MouseOver and MouseDown. The mouse handlers assign
        ''' only those three.
        ''' </summary>
        StatusNormal
        StatusMouseOver
        StatusMouseDown
        StatusMouseUp
        StatusMouseLeave
    End Enum

    ''' <summary>
    ''' Written by the mouse handlers and read by Paint; the two must agree on which value means
    ''' which fill.
    ''' </summary>
    Private _ButtonStatus As ButtonStatusEnum

    <Category("Appearance"), _
        EditorBrowsable(EditorBrowsableState.Always), _
        Browsable(True), _
        Description("BackColorInfo contains information about enhanced coloring in Normal status"), _
        Editor(GetType(BackColorSelectEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property BackColorInfo() As clsBackColorInfo
        Get
            If _BackColorInfo Is Nothing Then
                Return Nothing
            Else
                Return _BackColorInfo
            End If
        End Get
        Set(ByVal value As clsBackColorInfo)
            ' A Nothing value is ignored, with no repaint and no event. The field is never
            ' replaced: CopyFrom is called on the instance created in New, so this setter depends
            ' on New having succeeded.
            If value Is Nothing Then Exit Property
            _BackColorInfo.CopyFrom(value)
            ' The repaint comes before the event, so handlers run after the new colours are
            ' already scheduled to be drawn.
            Invalidate()
            RaiseEvent BackColorInfoChanged(Me)
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as BackColorInfo, for the fill Paint uses while _ButtonStatus is
    ''' StatusMouseOver.
    ''' </summary>
    <Category("Appearance"), _
        EditorBrowsable(EditorBrowsableState.Always), _
        Browsable(True), _
        Description("BackColorInfoOver contains information about enhanced coloring in MouseOver status"), _
        Editor(GetType(BackColorSelectEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property BackColorInfoOver() As clsBackColorInfo
        Get
            If _BackColorInfoOver Is Nothing Then
                Return Nothing
            Else
                Return _BackColorInfoOver
            End If
        End Get
        Set(ByVal value As clsBackColorInfo)
            If value Is Nothing Then Exit Property
            _BackColorInfoOver.CopyFrom(value)
            Invalidate()
            RaiseEvent BackColorInfoOverChanged(Me)
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as BackColorInfo, for the fill Paint uses while the left button is held down.
    ''' </summary>
    <Category("Appearance"), _
        EditorBrowsable(EditorBrowsableState.Always), _
        Browsable(True), _
        Description("BackColorInfoDown contains information about enhanced coloring in MouseDown status"), _
        Editor(GetType(BackColorSelectEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property BackColorInfoDown() As clsBackColorInfo
        Get
            If _BackColorInfoDown Is Nothing Then
                Return Nothing
            Else
                Return _BackColorInfoDown
            End If
        End Get
        Set(ByVal value As clsBackColorInfo)
            If value Is Nothing Then Exit Property
            _BackColorInfoDown.CopyFrom(value)
            Invalidate()
            RaiseEvent BackColorInfoDownChanged(Me)
        End Set
    End Property

    ''' <summary>
    ''' Text colour Paint uses in the MouseOver state. The setter does not invalidate, so a change
    ''' shows on the next repaint.
    ''' </summary>
    <Category("Appearance"), _
            EditorBrowsable(EditorBrowsableState.Always), _
            Browsable(True), _
            Description("The color of the Text on MouseOver status.")> _
        Public Property ForeColorOver() As System.Drawing.Color
        Get
            Return _ForeColorOver
        End Get
        Set(ByVal value As System.Drawing.Color)
            _ForeColorOver = value
        End Set
    End Property
    ''' <summary>
    ''' New copies ForeColor here, so changing ForeColor later does not change the hover text
    ''' colour.
    ''' </summary>
    Dim _ForeColorOver As System.Drawing.Color

    ''' <summary>
    ''' Text colour Paint uses in the MouseDown state; it is also seeded from ForeColor in New and
    ''' does not trigger a repaint when set.
    ''' </summary>
    <Category("Appearance"), _
            EditorBrowsable(EditorBrowsableState.Always), _
            Browsable(True), _
            Description("The color of the Text on MouseDown status.")> _
        Public Property ForeColorDown() As System.Drawing.Color
        Get
            Return _ForeColorDown
        End Get
        Set(ByVal value As System.Drawing.Color)
            _ForeColorDown = value
        End Set
    End Property
    Dim _ForeColorDown As System.Drawing.Color


    ''' <summary>
    ''' Read by the mouse handlers at the moment each event fires, not when the button grew.
    ''' </summary>
    <Category("Appearance"), _
            EditorBrowsable(EditorBrowsableState.Always), _
            Browsable(True), _
            Description("Can be Enlarged when MouseOver?")> _
    Public Property Enlarge() As Boolean
        Get
            Return _Enlarge
        End Get
        Set(ByVal value As Boolean)
            _Enlarge = value
        End Set
    End Property
    Dim _Enlarge As Boolean

    ''' <summary>
    ''' Stored as an Integer but exposed as a String; New sets it to 4.
    ''' </summary>
    Private _EnlargePercent As Integer
    <Category("Appearance"), _
            EditorBrowsable(EditorBrowsableState.Always), _
            Browsable(True), _
           Description("The percent value when the button is enlarged." & _
           "For instance, a value of 10 means 10% percent to enlarge.")> _
       Public Property EnlargePercent() As String
        Get
            Return _EnlargePercent.ToString()
        End Get
        Set(ByVal value As String)
            ' Both the comparison and CInt convert the string, so a non-numeric value throws
            ' inside the Try and the old percentage is kept. Math.Abs turns "-10" into 10.
            Try
                If _EnlargePercent <> value Then
                    _EnlargePercent = Math.Abs(CInt(value))
                End If
            Catch
                ' The error is shown as a message box from inside the setter, including when it is
                ' set in the designer.
                MessageBox.Show("Please, give an Integer number.", _
                "Invalid value for EnlargePercent property", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Set
    End Property

#End Region

#Region "Hidden/Non-Browsable properties"

#Region "Button Properites Hidden"
    ''' <summary>
    ''' These Shadows properties only forward to MyBase. Browsable(False) and
    ''' EditorBrowsableState.Never hide them from the Properties window and IntelliSense, but code
    ''' holding a plain Button reference still reaches the base members directly.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    Public Shadows Property AutoEllipsis() As Boolean
        Set(ByVal value As Boolean)
            MyBase.AutoEllipsis = value
        End Set
        Get
            Return MyBase.AutoEllipsis
        End Get
    End Property

    ''' <summary>
    ''' Hidden because Paint fills the background from the clsBackColorInfo objects and never reads
    ''' BackColor.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    Public Shadows Property BackColor() As System.Drawing.Color
        Set(ByVal value As System.Drawing.Color)
            MyBase.BackColor = value
        End Set
        Get
            Return MyBase.BackColor
        End Get
    End Property

    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    Public Shadows Property BackgroundImage() As System.Drawing.Image
        Set(ByVal value As System.Drawing.Image)
            MyBase.BackgroundImage = value
        End Set
        Get
            If MyBase.BackgroundImage Is Nothing Then Return Nothing
            Return MyBase.BackgroundImage
        End Get
    End Property

    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    Public Shadows Property BackgroundImageLayout() As System.Windows.Forms.ImageLayout
        Set(ByVal value As System.Windows.Forms.ImageLayout)
            MyBase.BackgroundImageLayout = value
        End Set
        Get
            Return MyBase.BackgroundImageLayout
        End Get
    End Property

    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    Public Shadows Property Image() As System.Drawing.Image
        Set(ByVal value As System.Drawing.Image)
            MyBase.Image = value
        End Set
        Get
            Return MyBase.Image
        End Get
    End Property

    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    Public Shadows Property ImageAlign() As System.Drawing.ContentAlignment
        Set(ByVal value As System.Drawing.ContentAlignment)
            MyBase.ImageAlign = value
        End Set
        Get
            Return MyBase.ImageAlign
        End Get
    End Property

    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
        Public Shadows Property ImageIndex() As Integer
        Set(ByVal value As Integer)
            MyBase.ImageIndex = value
        End Set
        Get
            Return MyBase.ImageIndex
        End Get
    End Property

    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
        Public Shadows Property ImageKey() As String
        Set(ByVal value As String)
            MyBase.ImageKey = value
        End Set
        Get
            Return MyBase.ImageKey
        End Get
    End Property

    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
        Public Shadows Property ImageList() As System.Windows.Forms.ImageList
        Set(ByVal value As System.Windows.Forms.ImageList)
            MyBase.ImageList = value
        End Set
        Get
            Return MyBase.ImageList
        End Get
    End Property

    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
        Public Shadows Property TextImageRelation() As System.Windows.Forms.TextImageRelation
        Set(ByVal value As System.Windows.Forms.TextImageRelation)
            MyBase.TextImageRelation = value
        End Set
        Get
            Return MyBase.TextImageRelation
        End Get
    End Property

    ''' <summary>
    ''' The setter has no body, so assigning through this property leaves the base FlatAppearance as
    ''' it was; the getter still returns it.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
        Public Shadows Property FlatAppearance() As System.Windows.Forms.FlatButtonAppearance
        Set(ByVal value As System.Windows.Forms.FlatButtonAppearance)
        End Set
        Get
            Return MyBase.FlatAppearance
        End Get
    End Property


    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
        Public Shadows Property FlatStyle() As System.Windows.Forms.FlatStyle
        Set(ByVal value As System.Windows.Forms.FlatStyle)
            MyBase.FlatStyle = value
        End Set
        Get
            Return MyBase.FlatStyle
        End Get
    End Property

    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
        Public Shadows Property UseVisualStyleBackColor() As Boolean
        Set(ByVal value As Boolean)
            MyBase.UseVisualStyleBackColor = value
        End Set
        Get
            Return MyBase.UseVisualStyleBackColor
        End Get
    End Property

    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
        Public Shadows Property UseMnemonic() As Boolean
        Set(ByVal value As Boolean)
            MyBase.UseMnemonic = value
        End Set
        Get
            Return MyBase.UseMnemonic
        End Get
    End Property
#End Region
#End Region

#Region "AboutBox"
    ''' <summary>
    ''' Built anew on every read from the application's assembly name, version parts and company
    ''' name.
    ''' </summary>
    <Category("Appearance"), _
            EditorBrowsable(EditorBrowsableState.Always), _
            Browsable(True), _
            Description("About")> _
    Public ReadOnly Property About() As String
        Get
            With My.Application.Info
                Return .AssemblyName & " v" & .Version.Major.ToString & "." & .Version.MajorRevision.ToString & " by " & .CompanyName
            End With
        End Get
    End Property
#End Region

#Region "Events"
    ''' <summary>
    ''' Handlers attached through an MLightButton reference bind to this Shadows declaration rather
    ''' than the inherited Control event.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
           Public Shadows Event BackgroundImageChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
           Public Shadows Event BackgroundImageLayoutChanged(ByVal sender As Object, ByVal e As System.EventArgs)


    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
           Public Shadows Event BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Runs only when the AutoSize flag itself changes, not when Text or Font change afterwards.
    ''' </summary>
    Private Sub MLightButton_AutoSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.AutoSizeChanged
        AutoSizeButton()
    End Sub
#End Region

#Region "Mouse events"
    ''' <summary>
    ''' Holds the location and size saved just before enlarging. An empty Size means nothing is
    ''' saved, which ChangeButtonSize checks before restoring.
    ''' </summary>
    Private Structure SpaceButtonStruct
        Public Location As Point
        Public Size As Size
    End Structure

    Dim _SpaceButton As SpaceButtonStruct

    ''' <summary>
    ''' The resize happens before the status change, so the Resize-triggered repaint and this
    ''' Invalidate both end with the MouseOver fill.
    ''' </summary>
    Private Sub MLightButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        If Enlarge Then ChangeButtonSize("Enlarge")

        '//Change graphics
        _ButtonStatus = ButtonStatusEnum.StatusMouseOver
        Invalidate()
    End Sub


    Private Sub MLightButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        ' This restores only if Enlarge is set at leave time, using the location and size
        ' saved when the pointer entered, if any.
        If Enlarge Then ChangeButtonSize("Normal")

        '//Change graphics
        _ButtonStatus = ButtonStatusEnum.StatusNormal
        Invalidate()
    End Sub


    ''' <summary>
    ''' Only the left button changes the look; the size is left as MouseEnter set it.
    ''' </summary>
    Private Sub MLightButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            _ButtonStatus = ButtonStatusEnum.StatusMouseDown
            Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' The left button restores the size and the normal colours even though the pointer is still
    ''' over the button. The MouseOver fill returns only after the pointer leaves and enters again,
    ''' and the later MouseLeave finds _SpaceButton empty and skips the resize.
    ''' </summary>
    Private Sub MLightButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If Enlarge Then ChangeButtonSize("Normal")

            '//Change graphics
            _ButtonStatus = ButtonStatusEnum.StatusNormal
            Invalidate()
        End If
    End Sub
#End Region

#Region "Paint graphics"

    ''' <summary>
    ''' Painting order is background fill, border lines, text, then focus frame. Each later step
    ''' draws over the earlier ones, so reordering would hide the border or text.
    ''' </summary>
    Private Sub MLightButton_Paint(ByVal sender As Object, ByVal event_e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Try
            Dim textBrush As Brush
            Dim barOutBounds As Rectangle
            Dim borderPen As Pen
            Dim barInBounds As Rectangle
            Dim rectText As RectangleF

            ' Bounds start at 0,0 because painting uses client coordinates.
            barInBounds = New Rectangle(0, 0, Me.Width, Me.Height)
            textBrush = New SolidBrush(ForeColor)
            borderPen = New Pen(Color.Black, 2)

            '//Ajust Text position and Text Alignment
            With rectText
                ' The text rectangle gets exactly the measured size. Only its position is set
                ' later by SetTextAlign, so text wider than the button is clipped by the control
                ' edge, not wrapped.
                Dim sizeText As SizeF = event_e.Graphics.MeasureString(Me.Text, Me.Font)
                rectText.Width = sizeText.Width
                rectText.Height = sizeText.Height
            End With

            ' A 2-pixel pen is centred on its line, so DrawRectangle over the full bounds puts its
            ' right and bottom edges at Width and Height, outside the client area. The extra lines
            ' at Right - 2 and Bottom - 2 draw the visible ones: at Width 90 the right line is at
            ' x = 88.
            If Me.Enabled Then
                '//
                '//Pick the data to paint according to button status
                '//
                Select Case _ButtonStatus
                    Case ButtonStatusEnum.StatusNormal
                        _BackColorInfo.FillBackGround(event_e, barInBounds)
                    Case ButtonStatusEnum.StatusMouseOver
                        _BackColorInfoOver.FillBackGround(event_e, barInBounds)
                        ' The default ForeColor brush is disposed before being replaced, so each
                        ' paint releases every brush it creates.
                        textBrush.Dispose()
                        textBrush = New SolidBrush(_ForeColorOver)
                    Case ButtonStatusEnum.StatusMouseDown
                        _BackColorInfoDown.FillBackGround(event_e, barInBounds)
                        textBrush.Dispose()
                        textBrush = New SolidBrush(_ForeColorDown)
                End Select

                '//Draw button
                '//Top and left lines
                event_e.Graphics.DrawRectangle(borderPen, barInBounds)
                '//Right line
                event_e.Graphics.DrawLine(borderPen, barInBounds.Right - 2, barInBounds.Top, barInBounds.Right - 2, barInBounds.Bottom)

            Else
                '//Disabled button
                _BackColorInfoDisabled.FillBackGround(event_e, barInBounds)
                ' A disabled button ignores ForeColor and ForeColorOver and always draws SlateGray
                ' text on the fixed Silver fill.
                textBrush.Dispose()
                textBrush = New SolidBrush(Color.SlateGray)
                '//Right line
                event_e.Graphics.DrawLine(borderPen, barInBounds.Right, barInBounds.Top, barInBounds.Right, barInBounds.Bottom - 2)
            End If

            '//Draw button
            '//Bottom line
            event_e.Graphics.DrawLine(borderPen, barInBounds.Left, barInBounds.Bottom - 2, barInBounds.Right, barInBounds.Bottom - 2)

            '//Text
            SetTextAlign(rectText, barInBounds)
            ' The text is drawn exactly as Text holds it; no ellipsis trimming is applied here.
            event_e.Graphics.DrawString(Me.Text, Me.Font, textBrush, rectText)

            '//Focus
            barOutBounds = Me.ClientRectangle
            ' The 3-pixel frame in ForeColor is drawn last so it sits over the border. Using
            ' disposes the pen even if drawing throws.
            If Me.ContainsFocus Then
                Using focusPen As New Pen(Me.ForeColor, 3)
                    event_e.Graphics.DrawRectangle(focusPen, barOutBounds)
                End Using
            End If

            '//Clean-up
            barInBounds = Nothing
            rectText = Nothing
            ' The pen and brush created in this call are released here on the normal path.
            borderPen.Dispose()
            textBrush.Dispose()
        Catch ex As Exception
            RaiseEvent ErrorOnPaint(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Forces a full repaint so the fill and border are redrawn at the new size, including when
    ''' ChangeButtonSize changes Width and Height.
    ''' </summary>
    Private Sub MLightButton_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Invalidate()
    End Sub

    ''' <summary>
    ''' Creates the colour objects the property setters later copy into; if this throws, the setters
    ''' and Paint meet missing objects.
    ''' </summary>
    Public Sub New()

        Try
            _BackColorInfo = New clsBackColorInfo
            _BackColorInfoOver = New clsBackColorInfo
            _BackColorInfoDown = New clsBackColorInfo

            '//
            '//Set default values
            '//
            _BackColorInfo.ColorGradient1 = Color.White
            _BackColorInfo.ColorGradient2 = Color.Silver

            ' Default gradients run from White to Silver for normal, Orange for hover and Blue for
            ' pressed.
            _BackColorInfoOver.ColorGradient2 = Color.Orange
            _BackColorInfoOver.ColorGradient1 = Color.White

            _BackColorInfoDown.ColorGradient2 = Color.Blue
            _BackColorInfoDown.ColorGradient1 = Color.White

            _BackColorInfoDisabled = New clsBackColorInfo
            With _BackColorInfoDisabled
                .BackColorType = clsBackColorInfo.BackColorTypeEnum.Solid
                .ColorSolid = Color.Silver
            End With

            ' ForeColor is read once here, so the hover and pressed text start in the same colour
            ' as the normal text.
            _ForeColorOver = ForeColor
            _ForeColorDown = ForeColor

            _Enlarge = False
            _EnlargePercent = 4

            _ButtonStatus = ButtonStatusEnum.StatusNormal

            _TextOffsetLeft = 3
            _TextOffsetTop = 3
            _TextOffsetRight = 5
            _TextOffsetBottom = 5

            ' Setting Size raises Resize, which already invalidates; the explicit Invalidate
            ' repeats that request.
            Size = New Size(90, 25)
            Invalidate()
        Catch ex As Exception
            RaiseEvent ErrorOnInit(Me, ex)
        End Try

    End Sub
#End Region

#Region "Button Functions"
    ''' <summary>
    ''' Worked example with the defaults: Width 90 and EnlargePercent "4" give Round(90 * 4 / 100) =
    ''' Round(3.6) = 4. The button then moves 4 pixels left and up and becomes 98 by 33, growing
    ''' equally on every side. The same offset, based on Width, is used for the height.
    ''' </summary>
    Private Sub ChangeButtonSize(ByVal Direction As String)
        '//Resize button when the mouse is on it
        '//to give a effect of raise-up and deep-down
        Select Case Direction
            Case "Enlarge"
                Dim ChangeSize As Integer

                '//Storage Button Location and Size
                '//onmouseenter only
                _SpaceButton.Location = Location
                _SpaceButton.Size = Size


                '//Enlarge offset
                ChangeSize = CInt(Math.Round(Width * EnlargePercent / 100))

                '//New Location
                Left -= ChangeSize
                Top -= ChangeSize

                '//Resize Button
                Width += (ChangeSize * 2)
                Height += (ChangeSize * 2)

            Case "Normal"
                '//Restore the Button size
                '//and Go back to the original position
                '//(on MouseLeave or MouseUp), once, and only if MouseEnter saved them
                If _SpaceButton.Size.IsEmpty Then Exit Sub
                Location = _SpaceButton.Location
                Size = _SpaceButton.Size
                _SpaceButton = Nothing

        End Select
    End Sub

    ''' <summary>
    ''' Sizes the button by creating a throwaway Button with the same Font and Text and AutoSize on,
    ''' then copying its Width and Height.
    ''' </summary>
    Private Sub AutoSizeButton()
        '//Adjust the Button size when 
        '//"Autosize" is enabled
        If Not AutoSize Then Exit Sub

        Dim btnTemp As New Button
        btnTemp.Font = Font
        btnTemp.Text = Text
        btnTemp.AutoSize = True
        Width = btnTemp.Width
        Height = btnTemp.Height
        btnTemp.Dispose()
    End Sub

    ''' <summary>
    ''' Works on areas, not widths. With the default offsets on a 90 by 25 button the room is (90 -
    ''' 3 - 5) * (25 - 3 - 5) = 82 * 17 = 1394. Text measuring 120 by 15 = 1800 is too big, so
    ''' characters are dropped from the front and "..." is appended and measured until the area
    ''' fits. Strings of length 0 or 1 come back unchanged.
    ''' </summary>
    Private Function GetTextWithEllipsis(ByVal strText As String, ByVal rectButton As Rectangle, ByVal e As System.Windows.Forms.PaintEventArgs) As String
        If strText.Length <= 1 Then Return strText

        Dim intHeightBtText, intAreaBtText As Integer
        Dim intWidthBtText As Integer
        Dim sizeText As SizeF

        sizeText = e.Graphics.MeasureString(strText, Font)

        '//Calculates the amount of space that we have to write the text
        intWidthBtText = rectButton.Width - _TextOffsetLeft - _TextOffsetRight
        intHeightBtText = rectButton.Height - _TextOffsetTop - _TextOffsetBottom

        intAreaBtText = intWidthBtText * intHeightBtText

        Dim intAreaText As Integer = CInt(sizeText.Width * sizeText.Height)

        '//
        '//Remove the first Char until
        '//the string fits
        '//
        Dim s As String = strText
        ' Text that already fits is returned without an ellipsis.
        If intAreaBtText >= intAreaText Then Return s
        Do While intAreaBtText < intAreaText
            s = s.Substring(1, s.Length - 1)
            sizeText = e.Graphics.MeasureString(s & "...", Font)
            intAreaText = CInt(sizeText.Width * sizeText.Height)
        Loop
        Return s & "..."
    End Function

    ''' <summary>
    ''' Changes only X and Y of the caller's rectangle through ByRef; the measured width and height
    ''' stay as they are. Example on a 90 by 25 button with 40 by 15 text: centre X = 45 - 20 = 25,
    ''' centre Y = 12.5 - 7.5 = 5, right X = 90 - 40 - 5 = 45, bottom Y = 25 - 15 - 5 = 5.
    ''' </summary>
    Private Sub SetTextAlign(ByRef rectFText As RectangleF, ByVal rectButton As Rectangle)
        Dim intCenterY, intCenterX, intRightX, intBottomY As Integer

        '//Ajust the Text with the Offset values
        intCenterX = CInt(rectButton.Width / 2 - rectFText.Width / 2)
        ' Centred positions ignore the offsets. Left and top positions use them directly, and
        ' right and bottom positions subtract them from the far edge.
        intCenterY = CInt(rectButton.Height / 2 - rectFText.Height / 2)

        intRightX = CInt(rectButton.Width - rectFText.Width - _TextOffsetRight)
        intBottomY = CInt(rectButton.Height - rectFText.Height - _TextOffsetBottom)

        Select Case TextAlign
            Case ContentAlignment.BottomCenter
                rectFText.X = intCenterX
                rectFText.Y = intBottomY


            Case ContentAlignment.BottomLeft
                rectFText.X = _TextOffsetLeft
                rectFText.Y = intBottomY


            Case ContentAlignment.BottomRight
                rectFText.X = intRightX
                rectFText.Y = intBottomY


            Case ContentAlignment.MiddleCenter
                rectFText.X = intCenterX
                rectFText.Y = intCenterY


            Case ContentAlignment.MiddleLeft
                rectFText.X = _TextOffsetLeft
                rectFText.Y = intCenterY

            Case ContentAlignment.MiddleRight
                rectFText.X = intRightX
                rectFText.Y = intCenterY

            Case ContentAlignment.TopCenter
                rectFText.X = intCenterX
                rectFText.Y = _TextOffsetTop

            Case ContentAlignment.TopLeft
                rectFText.X = _TextOffsetLeft
                rectFText.Y = _TextOffsetTop

            Case ContentAlignment.TopRight
                rectFText.X = intRightX
                rectFText.Y = _TextOffsetTop
        End Select
    End Sub
#End Region

End Class
