' Shows a floating message list fed by shared MCOMM events. Each message becomes a coloured,
' time-stamped row, and a clear event empties the list. An end event closes the window, and
' another event pins it on top. Handlers are attached in Window_Loaded and detached in
' Window_Closed, so the two lambdas must be the same instances both times.
Imports libExtraWindow
Imports MCOMM.SYSS
Imports MCOMM.VBAPI
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes

Public Class WinInstant
    ' Kept so that Window_Closed can take the handlers off the shared events again.
    Private dbgOutProc As MCOMM.EDbgOutEventHandler
    Private dbgClsProc As MCOMM.EDbgClsEventHandler

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        AddHandler MCOMM.EDingIns, AddressOf dingwo
        AddHandler MCOMM.EDbgEnd, AddressOf Close
        dbgOutProc =
            Sub(Text As String, lefttext As String)

                ' The event may be raised from any thread. BeginInvoke queues the row building
                ' onto the window's UI thread without blocking the caller.
                Me.Dispatcher.BeginInvoke(New Action(
                    Sub()

                        Dim thispanel As New DockPanel
                        Dim lefttextblk As New TextBlock With {.Text = lefttext, .Foreground = Brushes.Blue}



                        ' Labels default to blue; the warning label turns orange and the error
                        ' label turns red.
                        Select Case lefttext
                            Case "警告"
                                lefttextblk.Foreground = Brushes.Orange
                            Case "错误"
                                lefttextblk.Foreground = Brushes.Red
                        End Select
                        ' These two summary messages are relabelled as information in blue,
                        ' whatever label they arrived with.
                        Select Case Text
                            Case "未发现错误", "请改正上述错误，留神警告"
                                lefttextblk.Text = "信息"
                                lefttextblk.Foreground = Brushes.Blue
                        End Select
                        Dim righttextblk As New TextBlock With {.Text = Text}
                        thispanel.Children.Add(lefttextblk)
                        thispanel.Children.Add(New Rectangle With {.Width = 2, .Stroke = Brushes.Gray})
                        thispanel.Children.Add(righttextblk)
                        Dim lvi As New ListViewItem With {.Content = thispanel, .ToolTip = Date.Now.ToString}

                        If Text.Contains(",行") Then
                            ' Keeps what follows the last ",行" marker and the one character after
                            ' it, so "a,行:12" gives a Tag of "12".
                            lvi.Tag = Right(Text, Text.Length - Text.LastIndexOf(",行") - 3)
                            lvi.ToolTip = Date.Now.ToString & "双击跳转:" & lvi.Tag
                        End If
                        LstInst.Items.Add(lvi)

                    End Sub))

            End Sub
        AddHandler MCOMM.EDbgOut, dbgOutProc

        dbgClsProc =
            Sub()

                Me.Dispatcher.BeginInvoke(New Action(
                Sub()

                    LstInst.Items.Clear()

                End Sub))

            End Sub
        AddHandler MCOMM.EDbgCls, dbgClsProc


        Me.Left = MCOMM.w1startpt.Left
        Me.Top = MCOMM.w1startpt.Y + MCOMM.w1startpt.Height

        ' Places the window 20 pixels in from the right of the working area and 10 pixels from the
        ' top.
        Me.Left = My.Computer.Screen.WorkingArea.Width - Me.Width - 20
        Me.Top = 10

    End Sub

    Private Sub Window_Closed() Handles Me.Closed
        RemoveHandler MCOMM.EDingIns, AddressOf dingwo
        RemoveHandler MCOMM.EDbgEnd, AddressOf Close
        RemoveHandler MCOMM.EDbgOut, dbgOutProc
        RemoveHandler MCOMM.EDbgCls, dbgClsProc
    End Sub

    ''' <summary>
    ''' True keeps the window above other windows.
    ''' </summary>
    Private Sub dingwo(ding As Boolean)
        Me.Topmost = ding
    End Sub

    Private Sub Grid1_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles Grid1.PreviewMouseLeftButtonDown
        Me.DragMove()
    End Sub
End Class
