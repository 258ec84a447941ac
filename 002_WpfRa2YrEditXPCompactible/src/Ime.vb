Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Public Class Ime : Inherits ImeBase
    Private ReadOnly txb As TextBox
    Private ReadOnly li As ListBox
    Private p As ToolTip
    Private b As TextBlock
    ''' <summary>
    ''' Start is set before Length to select the range, and assigning SelectedText replaces that
    ''' range with Text, so a zero Length inserts at Start.
    ''' </summary>
    Protected Overrides Sub SelectAndSetText(Start As Integer, Length As Integer, Text As String)
        txb.SelectionStart = Start
        txb.SelectionLength = Length
        txb.SelectedText = Text
    End Sub
    ''' <summary>
    ''' Hiding uses Collapsed so the list gives up its layout space; the getter reports true only
    ''' for Visible.
    ''' </summary>
    Public Overrides Property ListVisible As Boolean
        Get
            Return li.Visibility = Visibility.Visible
        End Get
        Set(value As Boolean)
            If value Then
                li.Visibility = Visibility.Visible
            Else
                li.Visibility = Visibility.Collapsed
            End If
        End Set
    End Property
    Protected Overrides ReadOnly Property SelectPosition As Integer
        Get
            Return txb.SelectionStart
        End Get
    End Property
    Protected Overrides Property TextInBox As String
        Get
            Return txb.Text
        End Get
        Set(value As String)
            txb.Text = value
        End Set
    End Property
    Public Overrides Property ImeListBinding As IEnumerable
        Get
            Return li.ItemsSource
        End Get
        Set(value As IEnumerable)
            li.ItemsSource = value
        End Set
    End Property
    ''' <summary>
    ''' When the parent closes, both the tooltip and the list are dismissed, whereas losing focus
    ''' closes only the tooltip.
    ''' </summary>
    Private Sub parent_Closed(sender As Object, e As RoutedEventArgs)
        p.IsOpen = False
        ListVisible = False
    End Sub
    Private Sub txb_LostFocus(sender As Object, e As RoutedEventArgs)
        p.IsOpen = False
    End Sub
End Class
Public Class ImeItem
    Public Property Word As String
    Public Sub New(Wrd As String)
        Word = Wrd
    End Sub
End Class
