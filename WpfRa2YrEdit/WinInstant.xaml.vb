' Shows debug messages raised through shared MCOMM events as rows in the LstInst list, and reacts
' to events that clear the list, close the window or set whether it stays on top. Window_Loaded
' attaches every handler and Window_Closed detaches the same ones, so the two must be changed
' together. The message and clear handlers post their work to the window's dispatcher, so list
' changes run on the UI thread whichever thread raises the event.
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes

Public Class WinInstant
    ' Kept so that Window_Closed can take the handlers off the shared events again.
    Private dbgOutProc As MCOMM.EDbgOutEventHandler
    Private dbgClsProc As MCOMM.EDbgClsEventHandler
    Public Sub New()
        ' 此调用是设计器所必需的。
        InitializeComponent()

        ' 在 InitializeComponent() 调用之后添加任何初始化。

    End Sub

    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' An EDingIns event sets Topmost through dingwo, and an EDbgEnd event closes the window.
        AddHandler MCOMM.EDingIns, AddressOf dingwo
        AddHandler MCOMM.EDbgEnd, AddressOf Close
        ' Each message becomes one row holding a label, a gray bar and the message text, with the
        ' time it arrived as the tooltip.
        dbgOutProc = Sub(Text As String, lefttext As String)

                                      Me.Dispatcher.BeginInvoke(Sub()
                                                                    Dim dp As New DockPanel

                                                                    Dim tb As New TextBlock

                                                                    tb.Text = lefttext
                                                                    tb.Foreground = Brushes.Blue
                                                                    ' The label is blue by default, orange for "警告" and
                                                                    ' red for "错误".
                                                                    Select Case lefttext
                                                                        Case "警告"
                                                                            tb.Foreground = Brushes.Orange
                                                                        Case "错误"
                                                                            tb.Foreground = Brushes.Red
                                                                    End Select

                                                                    ' These two summary texts always get the label "信息"
                                                                    ' in blue, whatever label came with them.
                                                                    Select Case Text
                                                                        Case "未发现错误", "请改正上述错误，留神警告"
                                                                            tb.Text = "信息"
                                                                            tb.Foreground = Brushes.Blue
                                                                    End Select
                                                                    Dim tb2 As New TextBlock
                                                                    tb2.Text = Text

                                                                    dp.Children.Add(tb)
                                                                    dp.Children.Add(New Rectangle With {.Width = 2, .Stroke = Brushes.Gray})
                                                                    dp.Children.Add(tb2)
                                                                    Dim lvi As New ListViewItem With {.Content = dp, .ToolTip = Date.Now.ToString}
                                                                    If Text.Contains(",行") Then '如果可以定位，则用tag保存行，鼠标停留时显示备注。
                                                                        ' Keeps the text after ",行" minus its first
                                                                        ' character, so "x,行:12" gives a Tag of "12".
                                                                        lvi.Tag = Right(Text, Text.Length - Text.LastIndexOf(",行") - 3)
                                                                        lvi.ToolTip = Date.Now.ToString & "双击跳转:" & lvi.Tag
                                                                    End If
                                                                    Me.LstInst.Items.Add(lvi)
                                                                End Sub)
                                  End Sub
        AddHandler MCOMM.EDbgOut, dbgOutProc
        ' The clear is posted like the messages, so a clear raised after earlier messages runs
        ' after those rows have been added.
        dbgClsProc = Sub()
                         Me.Dispatcher.BeginInvoke(Sub()
                                                       Me.LstInst.Items.Clear()
                                                   End Sub)
                     End Sub
        AddHandler MCOMM.EDbgCls, dbgClsProc
        Me.Left = MCOMM.w1startpt.Left
        Me.Top = MCOMM.w1startpt.Y + MCOMM.w1startpt.Height
        ' The window ends up 20 units left of the right edge of the primary screen's working area
        ' and 10 from the top, because these assignments replace the two above.
        Me.Left = My.Computer.Screen.WorkingArea.Width - Me.Width - 20
        Me.Top = 10
    End Sub

    ''' <summary>
    ''' Without this, the shared events would keep calling into the closed window and keep it
    ''' reachable.
    ''' </summary>
    Private Sub Window_Closed() Handles Me.Closed
        RemoveHandler MCOMM.EDingIns, AddressOf dingwo
        RemoveHandler MCOMM.EDbgEnd, AddressOf Close
        RemoveHandler MCOMM.EDbgOut, dbgOutProc
        RemoveHandler MCOMM.EDbgCls, dbgClsProc
    End Sub

    Private Sub dingwo(ByVal ding As Boolean)
        Me.Topmost = ding
    End Sub

    ''' <summary>
    ''' The preview event fires before child controls handle the press, so a left-button press
    ''' anywhere in Grid1 drags the window.
    ''' </summary>
    Private Sub Grid1_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles Grid1.PreviewMouseLeftButtonDown
        Me.DragMove()
    End Sub
End Class
