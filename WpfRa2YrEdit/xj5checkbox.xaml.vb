' Combines a Checkdrag1 element and a T1 text element into one checkbox-like control, and
' re-exposes their settings as its own properties. Circle, checked-state and brush properties
' forward to Checkdrag1, and text properties forward to T1. The wrapper stores no values of its
' own. A preview mouse-down on Checkdrag1 flips IsChecked through the same forwarding property.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media

Partial Public Class xj5checkbox
    ''' <summary>
    ''' Reads straight from Checkdrag1, so it reflects the child's current state, including toggles
    ''' made by the mouse handler below.
    ''' </summary>
    Public Property IsChecked As Boolean
        Get
            Return Checkdrag1.IsChecked
        End Get
        Set(value As Boolean)
            Checkdrag1.IsChecked = value
        End Set
    End Property
    Public Property CircleMargin As Thickness
        Get
            Return Checkdrag1.Margin
        End Get
        Set(value As Thickness)
            Checkdrag1.Margin = value
        End Set
    End Property
    ''' <summary>
    ''' Writes the same value to both Width and Height so the circle stays as tall as it is wide;
    ''' for example, CircleR = 20 gives a 20 by 20 element. The getter reports Width alone.
    ''' </summary>
    Public Property CircleR As Double
        Get
            Return Checkdrag1.Width
        End Get
        Set(value As Double)
            Checkdrag1.Width = value
            Checkdrag1.Height = value
        End Set
    End Property
    Public Property 渐变时间毫秒 As Integer
        Get
            Return Checkdrag1.渐变时间毫秒
        End Get
        Set(value As Integer)
            Checkdrag1.渐变时间毫秒 = value
        End Set
    End Property
    Public Property EFillBrush As System.Windows.Media.Brush
        Get
            Return Checkdrag1.EFillBrush
        End Get
        Set(value As System.Windows.Media.Brush)
            Checkdrag1.EFillBrush = value
        End Set
    End Property
    Public Property EFillBrush2 As System.Windows.Media.Brush
        Get
            Return Checkdrag1.EFillBrush2
        End Get
        Set(value As System.Windows.Media.Brush)
            Checkdrag1.EFillBrush2 = value
        End Set
    End Property
    Public Property TextPadding As Thickness
        Get
            Return T1.Padding
        End Get
        Set(value As Thickness)
            T1.Padding = value
        End Set
    End Property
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

    ''' <summary>
    ''' Preview events tunnel, so this runs before Checkdrag1's own bubbling mouse handlers. Any
    ''' mouse button toggles the state, and the event is not marked handled, so it keeps routing
    ''' afterwards.
    ''' </summary>
    Private Sub Checkdrag1_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles Checkdrag1.PreviewMouseDown
        IsChecked = Not IsChecked
    End Sub
End Class
