' A button-like WPF control whose text element T1 is set up through wrapper properties and whose
' element D1 fades its opacity on mouse events. On load the two fill brushes go to D1 and G1, and
' D1 starts at the leave opacity. Enter, leave, press and release each start a DoubleAnimation on
' D1.Opacity lasting 渐变时间毫秒 milliseconds. Fade-ins always end at MouseEnterOpacity and fade-outs
' always start from it.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Partial Public Class w8btn

    ''' <summary>
    ''' Backing value for TextOffset; the setter rebuilds T1's TranslateTransform on every
    ''' assignment, so only assignments through TextOffset move the text.
    ''' </summary>
    Dim Toffset As New Point(0, 0)

    Public Property TextOffset As Point
        Get
            Return Toffset
        End Get
        Set(value As Point)
            Toffset = value
            T1.RenderTransform = New TranslateTransform(Toffset.X, Toffset.Y)
        End Set
    End Property
    ''' <summary>
    ''' TextSize and FontSize both read and write T1.FontSize, so they are two names for one value.
    ''' </summary>
    Public Property TextSize As Double
        Get
            Return T1.FontSize
        End Get
        Set(value As Double)
            T1.FontSize = value
        End Set
    End Property

    ''' <summary>
    ''' Both brushes are read only in Loaded, so they must be set before the control loads.
    ''' </summary>
    Public Property EFillBrush As Brush
    Public Property EFillBrush2 As Brush
    ''' <summary>
    ''' Duration of every fade; the default of 350 gives a TimeSpan of 0.35 seconds.
    ''' </summary>
    Public Property 渐变时间毫秒 As Integer = 350
    Public Property TextPadding As Thickness
        Get
            Return T1.Padding
        End Get
        Set(value As Thickness)
            T1.Padding = value
        End Set
    End Property
    ''' <summary>
    ''' Default levels: resting 0.6, pressed 0.2, hovered 1.
    ''' </summary>
    Public Property MouseLeaveOpacity As Double = 0.6
    Public Property MouseDownOpacity As Double = 0.2
    Public Property MouseEnterOpacity As Double = 1
    Public Property FontSize As Double
        Get
            Return T1.FontSize
        End Get
        Set(value As Double)
            T1.FontSize = value
        End Set
    End Property


    Public Property TextFontFamily As FontFamily
        Get
            Return T1.FontFamily
        End Get
        Set(value As FontFamily)
            T1.FontFamily = value
        End Set
    End Property
    Public Property TextFontWeight As FontWeight
        Get
            Return T1.FontWeight
        End Get
        Set(value As FontWeight)
            T1.FontWeight = value
        End Set
    End Property
    Public Property TextFontStyle As FontStyle
        Get
            Return T1.FontStyle
        End Get
        Set(value As FontStyle)
            T1.FontStyle = value
        End Set
    End Property
    Public Property TextTextWrapping As TextWrapping
        Get
            Return T1.TextWrapping
        End Get
        Set(value As TextWrapping)
            T1.TextWrapping = value
        End Set
    End Property

    Public Property Text As String
        Get
            Return T1.Text
        End Get
        Set(value As String)
            T1.Text = value
        End Set
    End Property


    Private Sub w8btn_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.D1.Background = EFillBrush2
        Me.G1.Background = EFillBrush

        Me.T1.FontSize = FontSize
        ' Starting at the resting level matches the From value of the first MouseEnter fade, so
        ' there is no jump.
        Me.D1.Opacity = MouseLeaveOpacity
    End Sub

    Private Sub w8btn_MouseEnter(sender As Object, e As Input.MouseEventArgs) Handles Me.MouseEnter
        ' Fades up from the resting level, e.g. 0.6 to 1 over 350 ms with the defaults.
        danru(MouseLeaveOpacity)
    End Sub

    Private Sub w8btn_MouseLeave(sender As Object, e As Input.MouseEventArgs) Handles Me.MouseLeave
        danchu(MouseLeaveOpacity)
    End Sub
    Private Sub w8btn_PreviewMouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles Me.PreviewMouseDown
        ' Preview event, so the press fade (1 to 0.2 by default) runs even if a child handles the
        ' click.
        danchu(MouseDownOpacity)
    End Sub
    ''' <summary>
    ''' Because From is always set, a new animation replaces any running one and snaps D1 to the
    ''' start value instead of continuing from its current opacity.
    ''' </summary>
    Private Sub danru(from1 As Double)
        Dim da1 As New DoubleAnimation
        da1.From = from1
        da1.To = MouseEnterOpacity
        da1.Duration = New Duration(New TimeSpan(0, 0, 0, 0, Me.渐变时间毫秒))
        Me.D1.BeginAnimation(OpacityProperty, da1)
    End Sub
    Private Sub danchu(to1 As Double)
        Dim da1 As New DoubleAnimation
        da1.From = MouseEnterOpacity
        da1.To = to1
        da1.Duration = New Duration(New TimeSpan(0, 0, 0, 0, Me.渐变时间毫秒))
        Me.D1.BeginAnimation(OpacityProperty, da1)
    End Sub
    Private Sub w8btn_PreviewMouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles Me.PreviewMouseUp
        ' Release fades back up from the pressed level to the hovered level, e.g. 0.2 to 1.
        danru(MouseDownOpacity)
    End Sub
End Class
