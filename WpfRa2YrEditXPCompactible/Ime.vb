' Connects a WPF TextBox and ListBox to the ImeBase completion logic by overriding its text,
' caret, selection, list-visibility and list-source members with the TextBox and ListBox.
' Double-clicking the list or pressing Enter in it passes the selected ImeItem to Pick. Changing
' the selection fetches help text for that item's word and shows it in a tooltip anchored to the
' list. The tooltip closes when the text box loses focus. Unloading the window also hides the
' list.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Public Class Ime : Inherits ImeBase
    Private ReadOnly txb As TextBox
    Private ReadOnly li As ListBox
    Private p As ToolTip
    Private b As TextBlock

    Public Sub New(txb As TextBox, li As ListBox, provider As IHelpProvider, help As Func(Of String, Task(Of String)))
        MyBase.New(provider, help)
        Me.txb = txb
        Me.li = li
        b = New TextBlock
        p = New ToolTip With {.Content = b, .PlacementTarget = li}
        AddHandler li.MouseDoubleClick, Sub() PickSelected()
        AddHandler li.KeyDown, Sub(sender As Object, e As Input.KeyEventArgs) If e.Key = Input.Key.Enter Then PickSelected()
        AddHandler li.SelectionChanged, AddressOf li_SelectionChanged
        AddHandler txb.LostFocus, AddressOf txb_LostFocus
        ' The text box must already be inside a window here, because otherwise GetWindow returns
        ' Nothing and this AddHandler throws.
        AddHandler Window.GetWindow(txb).Unloaded, AddressOf parent_Closed
        ListVisible = False
    End Sub

    Private Sub PickSelected()
        ' An empty selection or a non-ImeItem entry is ignored.
        If TypeOf li.SelectedItem Is ImeItem Then Pick(li.SelectedItem)
    End Sub

    ''' <summary>
    ''' The help task is continued on the UI thread, never waited for.
    ''' </summary>
    Private Sub li_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        If Not TypeOf li.SelectedItem Is ImeItem Then Return
        ' Result is read only inside the continuation, after the task has finished, so it does not
        ' block.
        HelpFor(CType(li.SelectedItem, ImeItem).Word).ContinueWith(Sub(t)
                                                                    b.Text = t.Result
                                                                    p.IsOpen = True
                                                                End Sub, TaskScheduler.FromCurrentSynchronizationContext)
    End Sub
    ''' <summary>
    ''' Selecting a range and then assigning SelectedText replaces it in place. For example, Start
    ''' 4, Length 3 and "abc" turn "key=foo" into "key=abc".
    ''' </summary>
    Protected Overrides Sub SelectAndSetText(Start As Integer, Length As Integer, Text As String)
        txb.SelectionStart = Start
        txb.SelectionLength = Length
        txb.SelectedText = Text
    End Sub
    Public Overrides Property ListVisible As Boolean
        Get
            Return li.Visibility = Visibility.Visible
        End Get
        Set(value As Boolean)
            If value Then
                li.Visibility = Visibility.Visible
            Else
                ' Collapsed frees the list's layout space. The getter treats Hidden like Collapsed
                ' and returns False for both.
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
    ''' <summary>
    ''' Returning Word lets the ListBox display each item without a data template.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Word
    End Function
End Class
