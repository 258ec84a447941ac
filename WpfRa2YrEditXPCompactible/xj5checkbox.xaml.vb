' Wraps two child elements as one check box: every public property reads and writes a member of
' Checkdrag1 or T1 directly, so the child elements hold all the state and nothing is cached here.
' The indicator settings go to Checkdrag1 and the text settings go to T1. A mouse press on
' Checkdrag1 flips the checked value through the same forwarding property.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media

Public Class xj5checkbox
    ''' <summary>
    ''' With no backing field, outside setters and the mouse-press toggle change the same
    ''' Checkdrag1.IsChecked value.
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
    ''' Setting 12 makes Checkdrag1 12 by 12, keeping it square; the getter returns only Width.
    ''' </summary>
    Public Property CircleR As Double
        Get
            Return Checkdrag1.Width
        End Get
        Set(value As Double)
            Checkdrag1.Width = value : Checkdrag1.Height = value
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
    Public Property EFillBrush As Brush
        Get
            Return Checkdrag1.EFillBrush
        End Get
        Set(value As Brush)
            Checkdrag1.EFillBrush = value
        End Set
    End Property
    Public Property EFillBrush2 As Brush
        Get
            Return Checkdrag1.EFillBrush2
        End Get
        Set(value As Brush)
            Checkdrag1.EFillBrush2 = value
        End Set
    End Property
    ''' <summary>
    ''' The text properties below touch T1 only, so they leave the indicator's size and margin
    ''' unchanged.
    ''' </summary>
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
    ''' Any mouse button toggles the value, because the button is not checked; true becomes false
    ''' and back on each press. The event is not marked handled, so it continues to the child.
    ''' </summary>
    Private Sub Checkdrag1_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles Checkdrag1.PreviewMouseDown
        IsChecked = Not IsChecked
    End Sub
End Class
