' Connects a TextBox and a ListBox to ImeBase completion. The overrides expose the box's text,
' caret and selection writing and the list's item source and visibility. Double-clicking an item
' or pressing Enter on it picks it. Selecting an item shows its help text in a tooltip placed on
' the list, and the tooltip closes when the box loses focus.
Imports System.Windows.Controls
Imports System.Windows
Imports Cynera.Ra2CodeAnalysis

''' <summary>
''' C# Ra2CodeAnalysis 兼容层，不是一个好用的类型
''' </summary>
Public Class Ime
    Inherits ImeBase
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
        AddHandler li.SelectionChanged, AddressOf ShowHelp
        AddHandler txb.LostFocus, AddressOf HidePopup
        ' The TextBox must already be inside a Window here, since GetWindow returns Nothing for a
        ' detached control.
        AddHandler Window.GetWindow(txb).Closed, AddressOf HidePopupAndList
        ' The list starts collapsed until the completion logic shows it.
        ListVisible = False
    End Sub

    Private Sub PickSelected()
        ' Only ImeItem entries are picked, so an empty selection or another item type is ignored.
        If TypeOf li.SelectedItem Is ImeItem Then Pick(li.SelectedItem)
    End Sub

    ''' <summary>
    ''' The tooltip opens only after HelpFor returns for the selected word; a non-ImeItem selection
    ''' leaves the tooltip unchanged.
    ''' </summary>
    Private Async Sub ShowHelp()
        If Not TypeOf li.SelectedItem Is ImeItem Then Return
        b.Text = Await HelpFor(CType(li.SelectedItem, ImeItem).Word)
        p.IsOpen = True
    End Sub
    Protected Overrides Sub SelectAndSetText(Start As Integer, Length As Integer, Text As String)
        ' Start must be set before Length and both before SelectedText, e.g. Start 4 and Length 3
        ' on "abc def" make Text replace "def".
        txb.SelectionStart = Start
        txb.SelectionLength = Length
        txb.SelectedText = Text
    End Sub
    Public Overrides Property ListVisible As Boolean
        Get
            Return li.Visibility = Visibility.Visible
        End Get
        Set
            If Value Then
                li.Visibility = Visibility.Visible
            Else
                ' Collapsed rather than Hidden, so the hidden list takes no layout space.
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
        Set
            txb.Text = Value
        End Set
    End Property

    Public Overrides Property ImeListBinding As IEnumerable
        Get
            Return li.ItemsSource
        End Get
        Set
            li.ItemsSource = Value
        End Set
    End Property

    Private Sub HidePopupAndList()
        p.IsOpen = False
        ListVisible = False
    End Sub

    Private Sub HidePopup()
        p.IsOpen = False
    End Sub
End Class
