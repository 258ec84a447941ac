' Code-behind for a check control that shows its state by fading the second ellipse in or out over
' a set number of milliseconds.
Imports System.Windows.Media
Imports System.Windows.Media.Animation

Partial Public Class checkdrag
    Private [checked] As Boolean = False
    Public Property 渐变时间毫秒 As Integer = 500
    Public Property IsChecked As Boolean
        Get
            Return [checked]
        End Get
        Set(value As Boolean)
            [checked] = value
            ' Both fills are applied again on every set, so brushes changed since the last toggle
            ' take effect.
            el1.Fill = EFillBrush
            el2.Fill = EFillBrush2
            If [checked] = True Then
                Dim anim As New DoubleAnimation
                anim.From = 0
                anim.To = 1
                ' With the default of 500, the fade takes half a second.
                anim.Duration = New TimeSpan(0, 0, 0, 0, 渐变时间毫秒)
                ' Because From is set explicitly, each fade restarts from its start value even if
                ' an earlier fade was only partway done.
                el2.BeginAnimation(OpacityProperty, anim)
            Else
                Dim anim As New DoubleAnimation
                anim.From = 1
                anim.To = 0
                anim.Duration = New TimeSpan(0, 0, 0, 0, 渐变时间毫秒)
                el2.BeginAnimation(OpacityProperty, anim)
            End If
        End Set
    End Property
    Public Property EBorderBrush As Brush
    Public Property EFillBrush As Brush
    Public Property EFillBrush2 As Brush
    Private Sub checkdrag_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        ' Starts hidden to match the default unchecked state before any animation has run.
        el2.Opacity = 0
    End Sub
End Class
