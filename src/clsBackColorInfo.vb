Imports System.Drawing.Drawing2D

'//
'//A colour set that MLightButton paints a status with: one solid colour, or a
'//gradient from ColorGradient1 at the top to ColorGradient2 at the bottom.
'//The same set can be used and reused for other controls.
'//
Public Class clsBackColorInfo

#Region "Variables/Properties"
    Public Enum BackColorTypeEnum
        Gradient
        Solid
    End Enum

    ''' <summary>
    ''' A new set paints as a gradient. Its three colours stay at the default Color value,
    ''' Color.Empty, until a setter or CopyFrom changes them.
    ''' </summary>
    Private _BackColorType As BackColorTypeEnum = BackColorTypeEnum.Gradient
    Private _ColorSolid As Color
    Private _ColorGradient1 As Color
    Private _ColorGradient2 As Color

    Public Property BackColorType() As BackColorTypeEnum
        Get
            Return _BackColorType
        End Get
        Set(ByVal value As BackColorTypeEnum)
            _BackColorType = value
        End Set
    End Property

    Public Property ColorSolid() As Color
        Get
            Return _ColorSolid
        End Get
        Set(ByVal value As Color)
            _ColorSolid = value
        End Set
    End Property

    Public Property ColorGradient1() As Color
        Get
            Return _ColorGradient1
        End Get
        Set(ByVal value As Color)
            _ColorGradient1 = value
        End Set
    End Property

    Public Property ColorGradient2() As Color
        Get
            Return _ColorGradient2
        End Get
        Set(ByVal value As Color)
            _ColorGradient2 = value
        End Set
    End Property
#End Region

#Region "Functions"
    ''' <summary>
    ''' Copies the four values field by field, so the target keeps no reference to source and later
    ''' changes to either set do not reach the other. A source of Nothing throws a
    ''' NullReferenceException on the first read.
    ''' </summary>
    Public Sub CopyFrom(ByVal source As clsBackColorInfo)
        _BackColorType = source.BackColorType
        _ColorSolid = source.ColorSolid
        _ColorGradient1 = source.ColorGradient1
        _ColorGradient2 = source.ColorGradient2
    End Sub

    ''' <summary>
    ''' Makes a new brush on each call and disposes it after the fill. Solid uses only ColorSolid;
    ''' the other type uses only the two gradient colours.
    ''' </summary>
    Public Sub FillBackGround(ByVal e As PaintEventArgs, ByVal rectBounds As Rectangle)
        Dim brushBack As Brush

        If _BackColorType = BackColorTypeEnum.Solid Then
            brushBack = New SolidBrush(_ColorSolid)
        Else
            ' Vertical mode puts ColorGradient1 on the top row of rectBounds and ColorGradient2 on
            ' the bottom. The constructor throws an ArgumentException for a rectangle of zero
            ' width or height.
            brushBack = New LinearGradientBrush(rectBounds, _ColorGradient1, _ColorGradient2, LinearGradientMode.Vertical)
        End If

        e.Graphics.FillRectangle(brushBack, rectBounds)
        brushBack.Dispose()
    End Sub
#End Region

End Class
