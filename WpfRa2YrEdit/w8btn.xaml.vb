' Implements a button-like control whose text properties pass straight through to the inner text
' block T1. Its D1 layer fades in opacity on mouse events. Enter fades D1 up from the leave level,
' leave fades it back down, press fades it to the down level, and release fades it up again. Each
' fade lasts 渐变时间毫秒 milliseconds. Brushes and the starting opacity are applied only on Loaded, so
' brush values set later do not reach D1 or G1.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation

Public Class w8btn
    ''' <summary>
    ''' Backing value for TextOffset, since T1 holds it only as a render transform.
    ''' </summary>
    Dim Toffset As New Point(0, 0)
    Public Property TextOffset() As Point
        Get
            Return Me.Toffset
        End Get
        Set(value As Point)
            Me.Toffset = value
            ' A render transform moves the text visually without changing layout.
            Me.T1.RenderTransform = New TranslateTransform(Toffset.X, Toffset.Y)
        End Set
    End Property

    Public Property TextSize() As Double
        Get
            Return Me.T1.FontSize
        End Get
        Set(value As Double)
            Me.T1.FontSize = value
        End Set
    End Property

    Public Property EFillBrush() As Brush

    Public Property EFillBrush2() As Brush

    ''' <summary>
    ''' Duration in milliseconds of every fade, 350 by default.
    ''' </summary>
    Public Property 渐变时间毫秒 As Integer = 350

    Public Property TextPadding() As Thickness
        Get
            Return Me.T1.Padding
        End Get
        Set(value As Thickness)
            Me.T1.Padding = value
        End Set
    End Property
    ''' <summary>
    ''' Opacity targets for D1 when resting, pressed and hovered.
    ''' </summary>
    Public Property MouseLeaveOpacity() As Double = 0.6
    Public Property MouseDownOpacity() As Double = 0.2
    Public Property MouseEnterOpacity() As Double = 1.0

    ''' <summary>
    ''' Shadows the inherited FontSize so it reads and writes T1, making it the same value as
    ''' TextSize.
    ''' </summary>
    Public Shadows Property FontSize() As Double
        Get
            Return Me.T1.FontSize
        End Get
        Set(value As Double)
            Me.T1.FontSize = value
        End Set
    End Property

    Public Property TextFontFamily() As FontFamily
        Get
            Return Me.T1.FontFamily
        End Get
        Set(value As FontFamily)
            Me.T1.FontFamily = value
        End Set
    End Property

    Public Property TextFontWeight() As FontWeight
        Get
            Return Me.T1.FontWeight
        End Get
        Set(value As FontWeight)
            Me.T1.FontWeight = value
        End Set
    End Property

    Public Property TextFontStyle() As FontStyle
        Get
            Return Me.T1.FontStyle
        End Get
        Set(value As FontStyle)
            Me.T1.FontStyle = value
        End Set
    End Property

    Public Property TextTextWrapping() As TextWrapping
        Get
            Return Me.T1.TextWrapping
        End Get
        Set(value As TextWrapping)
            Me.T1.TextWrapping = value
        End Set
    End Property

    Public Property Text() As String
        Get
            Return Me.T1.Text
        End Get
        Set(value As String)
            Me.T1.Text = value
        End Set
    End Property

    Private Sub w8btn_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.D1.Background = EFillBrush2
        Me.G1.Background = EFillBrush
        Me.T1.FontSize = FontSize
        ' Starts D1 at the resting level before any hover.
        Me.D1.Opacity = MouseLeaveOpacity
    End Sub

    Private Sub w8btn_MouseEnter(sender As Object, e As MouseEventArgs) Handles Me.MouseEnter
        danru(MouseLeaveOpacity)
    End Sub
    Private Sub w8btn_MouseLeave(sender As Object, e As MouseEventArgs) Handles Me.MouseLeave
        danchu(MouseLeaveOpacity)
    End Sub

    Private Sub w8btn_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles Me.PreviewMouseDown
        danchu(MouseDownOpacity)
    End Sub
    ''' <summary>
    ''' Fades D1 from the given level up to MouseEnterOpacity; the explicit From makes the fade jump
    ''' to that level even if another fade was midway.
    ''' </summary>
    Private Sub danru(from1 As Double)
        Dim da1 As New DoubleAnimation
        da1.From = from1
        da1.To = MouseEnterOpacity
        da1.Duration = New TimeSpan(0, 0, 0, 0, 渐变时间毫秒)
        Me.D1.BeginAnimation(UIElement.OpacityProperty, da1)

    End Sub

    ''' <summary>
    ''' Always starts from MouseEnterOpacity; a press with defaults fades 1.0 to 0.2 over 350 ms,
    ''' and BeginAnimation replaces any running fade.
    ''' </summary>
    Private Sub danchu(to1 As Double)
        Dim da1 As New DoubleAnimation
        da1.From = MouseEnterOpacity
        da1.To = to1
        da1.Duration = New TimeSpan(0, 0, 0, 0, 渐变时间毫秒)
        Me.D1.BeginAnimation(UIElement.OpacityProperty, da1)
    End Sub

    ''' <summary>
    ''' Release with defaults fades from 0.2 back up to 1.0.
    ''' </summary>
    Private Sub w8btn_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs) Handles Me.PreviewMouseUp
        danru(MouseDownOpacity)
    End Sub

End Class
