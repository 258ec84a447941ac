' A two-ellipse check control whose IsChecked setter refills both ellipses from the brush
' properties and fades el2 in or out over 渐变时间毫秒 milliseconds (500 by default). el2 starts fully
' transparent when initialized, so it shows only after checking.
Imports System.Windows.Media.Animation
Public Class checkdrag

    Private _渐变时间毫秒 As Integer = 500
    Public Property 渐变时间毫秒 As Integer
        Get
            Return _渐变时间毫秒
        End Get
        Set(value As Integer)
            _渐变时间毫秒 = value
        End Set
    End Property

    Dim [checked] As Boolean = False

    Public Property IsChecked As Boolean
        Get
            Return [checked]
        End Get
        Set(value As Boolean)
            [checked] = value
            ' Fills are reapplied on every set, so brushes changed after load take effect the next
            ' time IsChecked is assigned.
            Me.el1.Fill = Me.EFillBrush
            Me.el2.Fill = Me.EFillBrush2
            If [checked] Then

                Dim da = New DoubleAnimation
                da.From = 0
                da.To = 1
                da.Duration = New TimeSpan(0, 0, 0, 0, 渐变时间毫秒)
                Me.el2.BeginAnimation(System.Windows.UIElement.OpacityProperty, da)

            Else
                Dim da = New DoubleAnimation
                da.From = 1
                da.To = 0
                da.Duration = New TimeSpan(0, 0, 0, 0, 渐变时间毫秒)
                Me.el2.BeginAnimation(System.Windows.UIElement.OpacityProperty, da)
            End If
        End Set
    End Property

    Public Property EBorderBrush As Windows.Media.Brush

    Public Property EFillBrush As Windows.Media.Brush

    Public Property EFillBrush2 As Windows.Media.Brush

    Private Sub checkdrag_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        ' Matches the unchecked default so the first check fades in from 0.
        Me.el2.Opacity = 0
    End Sub
End Class
