' A borderless editor window that holds the four INI texts of a project (rules, art, ai, ra2) in
' four text boxes inside T1 and shows one at a time. loadproject reads a project file of key=path
' lines, and LoadTxt streams each file into its box on a background thread; a shared callback
' counts finished loads, then turns input back on and calls Ctab. Ctab shows the chosen box,
' rebuilds the cached analyzers through UpdateAnalysisCache, and may run CheckFile, which fills
' ErrorView with faults and warnings. Typing starts the LazyCheck timer, whose tick reloads the
' completion list and checks the text on a worker thread, while mouse moves over a box show help
' in a shared tooltip. Shared state (curtab, curtx, curana, currulesana, UpdateRequired,
' LoadComplete) ties these paths together, and MCOMM events let other windows load projects, jump
' to lines, switch tabs, fetch text and log messages here.
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports Microsoft.Win32
Imports Cynera.Ra2CodeAnalysis
Imports Cynera.Ra2CodeAnalysis.AnalysisHelper
Imports libExtraWindow
Imports MCOMM

Partial Public Class MainWindow
    ''' <summary>
    ''' Uniform zoom factor for T1, shared by the zoom-out and zoom-in handlers, which both rebuild
    ''' the LayoutTransform from it.
    ''' </summary>
    Dim scaleT1 As Double = 1
    ''' <summary>
    ''' Counts close attempts: 0 means none is pending, and 1 means a close within the next two
    ''' seconds shuts the application down.
    ''' </summary>
    Dim exit1 As Integer = 0
    ''' <summary>
    ''' One Ime per text box, created in Loaded; Ctab sets ListVisible on all four, so they must
    ''' exist before the first Ctab call.
    ''' </summary>
    Dim InpRu As Ime
    Dim InpRa As Ime
    Dim InpAr As Ime
    Dim InpAI As Ime
    ''' <summary>
    ''' The currently visible text box, set by Stab and read by UpdateAnalysisCache and the error
    ''' list double-click handler.
    ''' </summary>
    Dim curtx As TextBox
    Dim curtab As MCOMM.Ra2TextTab
    ''' <summary>
    ''' Stays False while texts are being streamed in; while False, Ctab skips checking, and the
    ''' rules analyzer is not built for the first time.
    ''' </summary>
    Dim LoadComplete As Boolean = False
    ''' <summary>
    ''' Its FileOk event drives loadproject, and its FileName is reused in the log messages of load
    ''' and save.
    ''' </summary>
    Private WithEvents OpenProject As New OpenFileDialog With {.Filter = "Ra2修改工程|*.Ra2Proj", .Title = "打开工程"}
    ''' <summary>
    ''' Starts disabled; the text input handler starts it only when it is not running, so
    ''' AutoCheckCode fires one second after the first keystroke of a burst and then stops it.
    ''' </summary>
    Private WithEvents LazyCheck As New Windows.Threading.DispatcherTimer With {.IsEnabled = False, .Interval = TimeSpan.FromSeconds(1)}
    ''' <summary>
    ''' One tooltip reused for all boxes; its TextBlock wraps at half the primary screen width, and
    ''' TXSPreviewMouseMove rewrites its text.
    ''' </summary>
    Dim ttp As ToolTip = New ToolTip With {.Content = New TextBlock With {.Foreground = System.Windows.Media.Brushes.Black, .MaxWidth = (System.Windows.SystemParameters.FullPrimaryScreenWidth / 2), .TextWrapping = TextWrapping.Wrap}}
    ''' <summary>
    ''' Shared flag that is False while a background check thread from AutoCheckCode is running, so
    ''' only one such check runs at a time.
    ''' </summary>
    Shared IsFinished As Boolean = True

    ''' <summary>
    ''' Shrinks by 0.05 only while the factor is positive; from 1, four clicks give 0.8.
    ''' </summary>
    Private Sub W8btn7_PreviewMouseDown() Handles W8btn7.PreviewMouseDown, RepeatButton2.Click
        If scaleT1 > 0 Then
            scaleT1 -= 0.05
        End If
        T1.LayoutTransform = New ScaleTransform(scaleT1, scaleT1)

    End Sub

    ''' <summary>
    ''' Grows by 0.05 per click with no upper bound.
    ''' </summary>
    Private Sub W8btn8_PreviewMouseDown() Handles W8btn8.PreviewMouseDown, RepeatButton1.Click
        scaleT1 += 0.05
        T1.LayoutTransform = New ScaleTransform(scaleT1, scaleT1)
    End Sub

    Private Sub W8btn9_PreviewMouseDown() Handles W8btn9.PreviewMouseDown
        Me.Close()
    End Sub

    ''' <summary>
    ''' The first close is cancelled and arms exit1; a second close within two seconds shuts the
    ''' application down.
    ''' </summary>
    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing
        If exit1 = 1 Then
            My.Application.Shutdown()
        Else
            exit1 += 1
            Title = "再按一次会退出。"
            MCOMM.DbgOut("再按一次会退出。", "信息")
            ' The wait runs on the thread pool so the UI stays responsive, and the reset is
            ' marshalled back through the Dispatcher because Title and exit1 belong to the UI
            ' thread.
            Task.Run(Sub()
                         Thread.Sleep(2000)
                         Me.Dispatcher.BeginInvoke(Sub()
                                                       exit1 = 0
                                                       Title = "Ra2修改帮助-Cynera-author@mail.example"
                                                       MCOMM.DbgOut("解除状态:再按一次会退出。", "信息")
                                                   End Sub)
                     End Sub)
            ' Cancelling keeps the window open while the second press is awaited.
            e.Cancel = True
        End If
    End Sub
    ''' <summary>
    ''' Handler for MCOMM.EDbgOut, which can be raised from worker threads such as the LoadTxt
    ''' callbacks, so the row is built on the UI thread. The error tag shows red, the warning tag
    ''' orange-red and any other tag blue, and each row holds the tag, a thin gray bar and the
    ''' message.
    ''' </summary>
    Private Sub AddInstant(text As String, Optional tp As String = "消息")
        Dim rectBrush As Brush
        Select Case tp
            Case "错误" : rectBrush = Brushes.Red
            Case "警告" : rectBrush = Brushes.OrangeRed
            Case Else : rectBrush = Brushes.Blue
        End Select
        With Me
            Me.Dispatcher.BeginInvoke(Sub()

                                          Dim stackpanelTotal As New VirtualizingStackPanel With {.Orientation = Controls.Orientation.Horizontal}
                                          With stackpanelTotal
                                              With .Children
                                                  .Add(New TextBlock With {.Text = tp, .Foreground = rectBrush})
                                                  .Add(New Shapes.Rectangle With {.Fill = Brushes.Gray, .Width = 2, .VerticalAlignment = VerticalAlignment.Stretch})
                                                  .Add(New TextBlock With {.Text = text})
                                              End With
                                          End With
                                          Me.LstInstant.Items.Add(stackpanelTotal)
                                      End Sub)
        End With
    End Sub
    ''' <summary>
    ''' Builds the error list columns from the display names on INIAnalizeInfo (key as binding path,
    ''' value as header), fills the work area, creates the completion helpers, opens the rules tab
    ''' and subscribes to the MCOMM events.
    ''' </summary>
    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded

        ' Expects ErrorView to use a GridView so columns can be added in code.
        Dim vw = CType(ErrorView.View, Windows.Controls.GridView)
        For Each kvp In DataGridDisplayNameAttribute.GetValueDicFromType(GetType(INIAnalizeInfo))
            vw.Columns.Add(
                New GridViewColumn With {
                .Header = kvp.Value,
                .DisplayMemberBinding = New System.Windows.Data.Binding With {.Path = New PropertyPath(kvp.Key)}
                })
        Next
        ' curtx must point at a box before Ctab runs, because UpdateAnalysisCache reads its text.
        Me.curtx = Me.TRu
        Me.MaxHeight = SystemParameters.WorkArea.Height
        Me.Height = Me.MaxHeight
        Me.MaxWidth = SystemParameters.WorkArea.Width
        Me.Width = Me.MaxWidth


        Me.InpRu = New Ime(Me.TRu, Me.AutoCompSel, New RulesHelpProvider, Function(s) GetHelpFromCache(s))

        ' The ra2 box gets no help provider, matching TXSPreviewMouseMove, which also gives Tra no
        ' provider help.
        Me.InpRa = New Ime(Me.Tra, Me.AutoCompSelRa, Nothing, Function(s) GetHelpFromCache(s))

        Me.InpAI = New Ime(Me.Tai, Me.AutoCompSelAI, New AIHelpProvider, Function(s) GetHelpFromCache(s))
        Me.InpAr = New Ime(Me.Tar, Me.AutoCompSelAr, New ArtHelpProvider, Function(s) GetHelpFromCache(s))
        ' LoadComplete is still False here, so no check runs; the constructor left UpdateRequired
        ' True, so this call builds curana and the rules analyzer from the empty rules box.
        Me.Ctab(MCOMM.Ra2TextTab.Rules)
        '-----------------
        MCOMM.w1startpt.X = Me.Left
        MCOMM.w1startpt.Y = Me.Top
        MCOMM.w1startpt.Height = Me.ActualHeight
        MCOMM.w1startpt.Width = Me.ActualWidth
        Me.Xj5checkbox3.IsChecked = True
        Me.Top = 0
        Me.Left = 0
        ' These events let other windows drive this one; EDbgCls clears the log through the
        ' Dispatcher because it may be raised off the UI thread.
        AddHandler MCOMM.ELoadProj, AddressOf loadproject
        AddHandler MCOMM.EGotoLine, AddressOf GotoLn
        AddHandler MCOMM.ERemoteCtab, AddressOf Ctab
        AddHandler MCOMM.EGetiniText, AddressOf GetiniTextProc
        AddHandler MCOMM.EDbgOut, AddressOf AddInstant
        AddHandler MCOMM.EDbgCls, Sub() Me.Dispatcher.BeginInvoke(Sub() LstInstant.Items.Clear())
        Me.Xj5checkbox4.IsChecked = True
        Me.Xj5checkbox5.IsChecked = False
        Me.Xj5checkbox1.IsChecked = True
        Me.Xj5checkbox2.IsChecked = True
        ' Matches Xj5checkbox4 being checked just above; its handler later passes the new state
        ' the same way.
        MCOMM.DingIns(True)
        Me.T1.ToolTip = Me.ttp

    End Sub
    ''' <summary>
    ''' Answers EGetiniText by handing the text of the requested tab back through MCOMM.GotiniText;
    ''' an unknown index is only logged.
    ''' </summary>
    Private Sub GetiniTextProc(idx As Integer)
        Select Case idx
            Case MCOMM.Ra2TextTab.Rules
                MCOMM.GotiniText(Me.TRu.Text)
            Case MCOMM.Ra2TextTab.Art
                MCOMM.GotiniText(Me.Tar.Text)
            Case MCOMM.Ra2TextTab.Ai
                MCOMM.GotiniText(Me.Tai.Text)

            Case MCOMM.Ra2TextTab.Ra2
                MCOMM.GotiniText(Me.Tra.Text)
            Case Else
                MCOMM.DbgOut(idx.ToString(), "信息")
        End Select
    End Sub
    Private Sub GotoLn(line As Integer, tbname As String)
        Try
            For Each ch As TextBox In Me.T1.Children

                If ch.Name <> tbname Then Continue For
                ' The window is focused first so that focusing the box works when the request
                ' comes from another window.
                Me.Focus()
                ch.Focus()
                line -= 1


                ch.Select(ch.GetCharacterIndexFromLineIndex(line), ch.GetLineText(line).Length)
                ch.ScrollToLine(line)
            Next
        Catch ex As Exception
            MCOMM.DbgOut(ex.Message, "信息")
        End Try

    End Sub
    ''' <summary>
    ''' Collapses every box whose name differs and makes the named one visible and current; if no
    ''' name matches, curtx stays unchanged. The analysis cache is then refreshed for the new
    ''' current box.
    ''' </summary>
    Private Sub Stab(name As String)

        For Each ch As TextBox In Me.T1.Children
            If ch.Name <> name Then
                ch.Visibility = Visibility.Collapsed
                Continue For
            End If
            Me.curtx = ch
            ch.Visibility = Visibility.Visible

        Next
        UpdateAnalysisCache()
    End Sub

    ''' <summary>
    ''' curana analyzes the current box's text for any tab, while currulesana analyzes the rules
    ''' text and is passed as the reference to the art and AI analyzers and to help lookups on the
    ''' rules tab.
    ''' </summary>
    Dim curana As INIAnalizer
    Dim currulesana As RulesAnalizer
    ''' <summary>
    ''' Dirty flag set by text changes, tab switches, compare-mode clicks and finished loads, and
    ''' cleared once the cache is rebuilt.
    ''' </summary>
    Dim UpdateRequired As Boolean
    Private Sub UpdateAnalysisCache()
        If UpdateRequired Then curana = New INIAnalizer(Me.curtx.Text, Me.CompareText.IsChecked)
        ' The rules analyzer is rebuilt when UpdateRequired is True, or when none exists yet and
        ' loading is complete. With the flag False, no analyzer and LoadComplete True, the inner
        ' test is False, so it rebuilds; with LoadComplete False instead, the inner test is True
        ' and it skips. In both cases the rebuild happens only on the rules tab.
        If Not ((Me.currulesana IsNot Nothing OrElse LoadComplete = False) AndAlso UpdateRequired = False) Then
            If Me.curtab = MCOMM.Ra2TextTab.Rules Then currulesana = New RulesAnalizer(Me.TRu.Text, Me.CompareText.IsChecked)
        End If

        UpdateRequired = False
    End Sub

    ''' <summary>
    ''' Public so MCOMM.ERemoteCtab can switch tabs. curtab and the dirty flag are set before Stab,
    ''' so the cache rebuild inside Stab already sees the new tab and builds the rules analyzer
    ''' before the rules check uses it.
    ''' </summary>
    Public Sub Ctab(index As MCOMM.Ra2TextTab)
        Me.curtab = index
        Me.UpdateRequired = True
        MCOMM.curtab = index
        Me.InpRu.ListVisible = False
        Me.InpRa.ListVisible = False
        Me.InpAI.ListVisible = False
        Me.InpAr.ListVisible = False
        Select Case index
            Case MCOMM.Ra2TextTab.Rules
                Me.W8btn2.TextFontWeight = FontWeights.Heavy
                Me.W8btn3.TextFontWeight = FontWeights.Light
                Me.W8btn4.TextFontWeight = FontWeights.Light
                Me.W8btn5.TextFontWeight = FontWeights.Light
                Stab("TRu")
                '----------
                If LoadComplete = False OrElse Me.Xj5checkbox1.IsChecked = False Then Exit Select
                ' The rules tab reuses the cached rules analyzer, while the other tabs build a
                ' fresh analyzer, with the art and AI ones taking currulesana as their reference.
                CheckFile(Me.currulesana)
            Case MCOMM.Ra2TextTab.Art
                Me.W8btn2.TextFontWeight = FontWeights.Light
                Me.W8btn3.TextFontWeight = FontWeights.Heavy
                Me.W8btn4.TextFontWeight = FontWeights.Light
                Me.W8btn5.TextFontWeight = FontWeights.Light
                Stab("Tar")
                '----------
                If LoadComplete = False OrElse Me.Xj5checkbox1.IsChecked = False Then Exit Select
                CheckFile(New ArtAnalizer(Me.Tar.Text, currulesana, CompareText.IsChecked))
            Case MCOMM.Ra2TextTab.Ai
                Me.W8btn2.TextFontWeight = FontWeights.Light
                Me.W8btn3.TextFontWeight = FontWeights.Light
                Me.W8btn4.TextFontWeight = FontWeights.Heavy
                Me.W8btn5.TextFontWeight = FontWeights.Light
                Stab("Tai")
                '----------
                If LoadComplete = False OrElse Me.Xj5checkbox1.IsChecked = False Then Exit Select
                CheckFile(New AIAnalizer(Me.Tai.Text, currulesana, CompareText.IsChecked))

            Case MCOMM.Ra2TextTab.Ra2
                Me.W8btn2.TextFontWeight = FontWeights.Light
                Me.W8btn3.TextFontWeight = FontWeights.Light
                Me.W8btn4.TextFontWeight = FontWeights.Light
                Me.W8btn5.TextFontWeight = FontWeights.Heavy
                Stab("Tra")
                '----------
                If LoadComplete = False OrElse Me.Xj5checkbox1.IsChecked = False Then Exit Select
                CheckFile(New INIAnalizer(Me.Tra.Text, CompareText.IsChecked))

        End Select
    End Sub

    ''' <summary>
    ''' Dragging the top grid moves the borderless window.
    ''' </summary>
    Private Sub Grid1_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles Grid1.PreviewMouseLeftButtonDown
        Me.DragMove()
    End Sub

    Private Sub W8btn1_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles W8btn1.PreviewMouseLeftButtonUp
        Me.Pop1.IsOpen = True
    End Sub

    Private Sub W8btn0_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles W8btn0.PreviewMouseLeftButtonDown
        Me.DragMove()
    End Sub
    Private Sub Pop1_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs) Handles Pop1.PreviewMouseUp
        Me.Pop1.IsOpen = False
    End Sub

    Private Sub W8btn2_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles W8btn2.PreviewMouseLeftButtonDown
        Me.Ctab(MCOMM.Ra2TextTab.Rules)
    End Sub
    Private Sub W8btn3_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles W8btn3.PreviewMouseLeftButtonDown
        Me.Ctab(MCOMM.Ra2TextTab.Art)
    End Sub

    Private Sub W8btn4_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles W8btn4.PreviewMouseLeftButtonDown
        Me.Ctab(MCOMM.Ra2TextTab.Ai)
    End Sub

    Private Sub W8btn5_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles W8btn5.PreviewMouseLeftButtonDown
        Me.Ctab(MCOMM.Ra2TextTab.Ra2)
    End Sub
    Private Sub W8btn6_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles W8btn6.PreviewMouseLeftButtonDown

        MCOMM.DbgClear()

    End Sub


    ''' <summary>
    ''' The preview event fires before the checkbox toggles, so False here means it is being
    ''' checked, which opens the WinInstant window; unchecking calls DbgEnd instead. Geometry is
    ''' refreshed first, as in Loaded.
    ''' </summary>
    Private Sub Xj5checkbox3_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles Xj5checkbox3.PreviewMouseLeftButtonDown
        MCOMM.w1startpt.X = Me.Left
        MCOMM.w1startpt.Y = Me.Top
        MCOMM.w1startpt.Height = Me.ActualHeight
        MCOMM.w1startpt.Width = Me.ActualWidth
        If Me.Xj5checkbox3.IsChecked = False Then
            Dim w As New WinInstant
            w.Owner = Me
            w.Show()
        Else
            MCOMM.DbgEnd()
        End If
    End Sub
    ''' <summary>
    ''' Loading happens in the FileOk handler, so cancelling the dialog loads nothing.
    ''' </summary>
    Private Sub Popen_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles Popen.PreviewMouseLeftButtonDown
        Me.OpenProject.ShowDialog()
    End Sub
    ''' <summary>
    ''' Each project line is key=path, with text after an apostrophe ignored; "art=art.ini'note"
    ''' gives the key art and the path art.ini. The project text is kept in MCOMM.currentproj so
    ''' SaveAllBase can reuse the same paths.
    ''' </summary>
    Private Sub loadproject(path As String)
        Try
            ' Input stays blocked until the last load callback turns hit testing back on.
            Me.IsHitTestVisible = False
            MCOMM.currentproj = Clsini.ReadAllText(path, 0)
            Me.OpenProject.FileName = path
            Dim Lns As String() = Split(MCOMM.currentproj, vbCrLf)

            MCOMM.DbgOut("正在加载工程文件:" & Me.OpenProject.FileName, "信息")
            ' lcnt starts at 4 less the number of files (ra2, rules, art, ai) the project names, and
            ' every callback raises it by one, so completion runs on the callback that brings it to
            ' 4, however many files there are.
            Dim lcnt As Integer = 4 - Lns.Count(Function(l) {"ra2", "rules", "art", "ai"}.Contains(Split(Split(l, "'")(0), "=")(0)))
            ' Runs on the LoadTxt worker threads, hence Interlocked. The completing call restores
            ' input synchronously and queues Ctab, which runs after the text chunks that were
            ' queued earlier, so the check sees the full texts.
            Dim tmb As New Action(Sub()
                                      If Interlocked.Increment(lcnt) = 4 Then

                                          MCOMM.DbgOut("已加载文本", "信息")
                                          Me.LoadComplete = True
                                          Me.UpdateRequired = True

                                          Me.Dispatcher.Invoke(Sub() Me.IsHitTestVisible = True)
                                          ' UpdateRequired is set just before this, so Ctab
                                          ' rebuilds the analyzers from the loaded texts.
                                          Me.Dispatcher.BeginInvoke(Sub() Ctab(curtab))

                                      End If
                                  End Sub)
            ' Keys other than the four known ones are skipped, and a repeated key loads its box
            ' again with another callback, which the starting count already includes.
            For Each Ln As String In Lns
                Dim tabnm As String = Split(Split(Ln, "'")(0), "=")(0)
                Select Case tabnm
                    Case "ra2"
                        Me.LoadTxt(Me.Tra, Clsini.ReadAllText(Split(Split(Ln, "'")(0), "=")(1), 0), tmb)
                    Case "rules"
                        Me.LoadTxt(Me.TRu, Clsini.ReadAllText(Split(Split(Ln, "'")(0), "=")(1), 0), tmb)
                    Case "art"
                        Me.LoadTxt(Me.Tar, Clsini.ReadAllText(Split(Split(Ln, "'")(0), "=")(1), 0), tmb)
                    Case "ai"
                        Me.LoadTxt(Me.Tai, Clsini.ReadAllText(Split(Split(Ln, "'")(0), "=")(1), 0), tmb)
                End Select
            Next
            ' A project that names no file gets no callback, so input comes back here.
            If lcnt = 4 Then Me.IsHitTestVisible = True

            MCOMM.DbgOut("加载中,请稍候:" & Me.OpenProject.FileName, "信息")


        Catch
            ' Any failure while reading or parsing ends up here, and input is turned back on so
            ' the window is not left frozen.
            MCOMM.DbgOut("无法加载工程:" & Err.Description & ",错误代码:" & Err.Number, "错误")
            Me.IsHitTestVisible = True
        End Try
    End Sub
    Private Sub projfileok() Handles OpenProject.FileOk

        loadproject(OpenProject.FileName)

    End Sub


    ''' <summary>
    ''' The box is cleared on the calling thread, and then a worker thread queues the text in blocks
    ''' of blocksize characters with a 1 ms pause between blocks, so the UI stays responsive. For
    ''' 12000 characters and the default 5000, it appends 1-5000, 5001-10000 and 10001-12000; an
    ''' empty string queues one empty append.
    ''' </summary>
    Private Sub LoadTxt(tb As TextBox, str As String, LoadedCallback As Action, Optional ByVal blocksize As Integer = 5000)

        tb.Text = ""

        Dim P As New Thread(Sub()
                                For i As Integer = 0 To str.Length Step blocksize
                                    ' start is declared inside the loop, so each queued append
                                    ' keeps its own value, and the +1 is there because Mid counts
                                    ' from 1.
                                    Dim start = i + 1
                                    Me.Dispatcher.BeginInvoke(Sub()
                                                                  tb.AppendText(Mid(str, start, blocksize))
                                                              End Sub)
                                    Thread.Sleep(1)
                                Next
                                Thread.Sleep(100)
                                ' After a short pause the cache is marked stale, and the callback
                                ' is invoked on this worker thread, not the UI thread.
                                Me.UpdateRequired = True

                                LoadedCallback.Invoke()
                            End Sub)
        P.Start()

    End Sub
    Private Sub tappend(tb As TextBox, str As String)
        Me.Dispatcher.Invoke(Sub()
                             End Sub)

    End Sub
    ''' <summary>
    ''' Only entering the ra2 box applies the setting, and it then sets AutoWordSelection on every
    ''' box from Xj5checkbox2.
    ''' </summary>
    Private Sub Tra_MouseEnter(sender As Object, e As MouseEventArgs) Handles Tra.MouseEnter
        If Me.Xj5checkbox2.IsChecked Then
            For Each ch As TextBox In Me.T1.Children
                ch.AutoWordSelection = True
            Next
        Else
            For Each ch As TextBox In Me.T1.Children
                ch.AutoWordSelection = False
            Next
        End If
    End Sub
    Private Sub Pnew_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles Pnew.PreviewMouseLeftButtonDown
        Dim wnp As New Winnewproj
        wnp.Show()
    End Sub
    ''' <summary>
    ''' Writes each box's text to the path its key names in the project text stored at load time,
    ''' using the same key=path parsing as loadproject. It stops with an error message when no
    ''' project text is stored.
    ''' </summary>
    Private Sub SaveAllBase()
        Try
            If MCOMM.currentproj.Length = 0 Then
                MCOMM.DbgOut("工程未加载，无法保存", "错误")
                Exit Sub
            End If
            Dim Lns As String() = Split(MCOMM.currentproj, vbCrLf)

            MCOMM.DbgOut("正在读取工程文件以保存:" & Me.OpenProject.FileName, "信息")
            For Each Ln As String In Lns
                Dim tabnm As String = Split(Split(Ln, "'")(0), "=")(0)
                Select Case tabnm
                    Case "ra2"
                        Clsini.WriteAllText(Me.Tra.Text, Split(Split(Ln, "'")(0), "=")(1), 0)
                    Case "rules"
                        Clsini.WriteAllText(Me.TRu.Text, Split(Split(Ln, "'")(0), "=")(1), 0)
                    Case "art"
                        Clsini.WriteAllText(Me.Tar.Text, Split(Split(Ln, "'")(0), "=")(1), 0)
                    Case "ai"
                        Clsini.WriteAllText(Me.Tai.Text, Split(Split(Ln, "'")(0), "=")(1), 0)
                End Select
            Next
            MCOMM.DbgOut("写入完成:" & Me.OpenProject.FileName, "信息")

        Catch
            MCOMM.DbgOut("无法加载工程:" & Err.Description & "错误代码:" & Err.Number, "错误")
        End Try

    End Sub
    Private Sub SaveAll() Handles Psave.PreviewMouseLeftButtonDown
        SaveAllBase()
    End Sub

    Private Sub Window_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        ' Modifiers must be exactly Control, so Ctrl+Shift+S or Ctrl+Alt+F do not match.
        If e.Key = Key.S And Keyboard.Modifiers = ModifierKeys.Control Then
            SaveAllBase()
        ElseIf e.Key = Key.F And Keyboard.Modifiers = ModifierKeys.Control Then
            Dim FindStr As New FindStr
            FindStr.Owner = Me

            FindStr.Show()
        End If


    End Sub

    ''' <summary>
    ''' Reformats all four texts with Ra2IniClass.TrimLine and streams them back in. Input is
    ''' blocked and the error list is emptied until the fourth callback brings the counter to 4 and
    ''' calls Ctab again.
    ''' </summary>
    Private Sub W8btn10_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles W8btn10.PreviewMouseLeftButtonDown

        MCOMM.DbgOut("等待中", "信息")
        Me.IsHitTestVisible = False
        Me.ErrorView.ItemsSource = Nothing
        Me.LoadComplete = False
        Dim complete As Integer = 0
        Dim tmb As New Action(Sub()
                                  If Interlocked.Increment(complete) = 4 Then


                                      MCOMM.DbgOut("已加载文本", "信息")
                                      Me.LoadComplete = True

                                      Me.Dispatcher.Invoke(Sub() Me.IsHitTestVisible = True)
                                      Me.Dispatcher.BeginInvoke(Sub() Ctab(curtab))

                                  End If
                              End Sub)
        Dim rcc As New Ra2IniClass(True, "")
        ' The trimmed text is computed from the current box contents before LoadTxt clears the
        ' box, since arguments are evaluated first.
        Me.LoadTxt(Me.TRu, rcc.TrimLine(Me.TRu.Text), tmb)
        Me.LoadTxt(Me.Tai, rcc.TrimLine(Me.Tai.Text), tmb)
        Me.LoadTxt(Me.Tar, rcc.TrimLine(Me.Tar.Text), tmb)
        Me.LoadTxt(Me.Tra, rcc.TrimLine(Me.Tra.Text), tmb)
    End Sub

    ''' <summary>
    ''' Switches to the rules tab and then checks a freshly built rules analyzer, whatever the state
    ''' of Xj5checkbox1 or LoadComplete.
    ''' </summary>
    Private Sub W8btn11_PreviewMouseDown() Handles W8btn11.PreviewMouseDown
        Me.Ctab(MCOMM.Ra2TextTab.Rules)
        CheckFile(New RulesAnalizer(Me.TRu.Text, CompareText.IsChecked))
    End Sub

    Private Sub W8btn12_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles W8btn12.PreviewMouseLeftButtonDown
        Dim WA As New WinAbout
        WA.ShowDialog()
    End Sub

    Private Sub W8btn13_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles W8btn13.PreviewMouseLeftButtonDown
        Dim FindStr As New FindStr
        FindStr.Owner = Me
        FindStr.Show()
    End Sub

    Private Sub W8btn14_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles W8btn14.PreviewMouseLeftButtonDown
        Me.Ctab(MCOMM.Ra2TextTab.Ai)
        ' Uses the cached rules analyzer as the reference, which may be out of date if the rules
        ' text changed since it was last rebuilt.
        CheckFile(New AIAnalizer(Me.Tai.Text, currulesana, CompareText.IsChecked))
    End Sub

    ''' <summary>
    ''' Setting FontSize on the window lets child elements that don't set their own inherit it.
    ''' </summary>
    Private Sub Slider1_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles Slider1.ValueChanged
        Me.FontSize = Slider1.Value
    End Sub

    ''' <summary>
    ''' PreviewMouseDown fires before the checkbox toggles, so negating IsChecked gives the state
    ''' after the click; the Topmost handler below works the same way.
    ''' </summary>
    Private Sub Xj5checkbox4_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles Xj5checkbox4.PreviewMouseDown
        MCOMM.DingIns(Not Me.Xj5checkbox4.IsChecked)
    End Sub


    Private Sub Xj5checkbox5_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles Xj5checkbox5.PreviewMouseDown
        Me.Topmost = Not Me.Xj5checkbox5.IsChecked
    End Sub

    Private Sub TRu_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles TRu.PreviewTextInput, Tar.PreviewTextInput, Tai.PreviewTextInput, Tra.PreviewTextInput

        ' The timer is restarted only when checking is enabled and it is not already running.
        If Not (Me.Xj5checkbox1.IsChecked = False OrElse Me.LazyCheck.IsEnabled) Then
            Me.LazyCheck.Stop()
            Me.LazyCheck.Start()


        End If
    End Sub

    Private Sub BtnChkArt_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles BtnChkArt.PreviewMouseLeftButtonDown
        Me.Ctab(MCOMM.Ra2TextTab.Art)
        CheckFile(New ArtAnalizer(Me.Tar.Text, currulesana, CompareText.IsChecked))
    End Sub

    ''' <summary>
    ''' Minimizing can throw InvalidOperationException in some window states, and it is ignored.
    ''' </summary>
    Private Sub btnMin_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles btnMin.PreviewMouseLeftButtonDown
        Try
            Me.WindowState = WindowState.Minimized
        Catch ex As InvalidOperationException
        End Try
    End Sub
    Private Sub TRu_LostFocus(sender As Object, e As RoutedEventArgs) Handles Tra.LostFocus, Tai.LostFocus, Tar.LostFocus, TRu.LostFocus
        Me.ttp.IsOpen = False
    End Sub

    ''' <summary>
    ''' Jumps to the line of the selected result in the current box, with line numbers of 0 or less
    ''' mapped to 1.
    ''' </summary>
    Private Sub ErrorView_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles ErrorView.PreviewMouseDoubleClick
        If Me.ErrorView.SelectedItem Is Nothing Then Exit Sub
        With CType(Me.ErrorView.SelectedItem, INIAnalizeInfo)
            GotoLn(If(.LineNumber > 0, .LineNumber, 1), curtx.Name)
        End With
    End Sub

    Private Sub TRu_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TRu.TextChanged, Tai.TextChanged, Tar.TextChanged, Tra.TextChanged
        UpdateRequired = True
    End Sub

    Private Sub CompareText_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs) Handles CompareText.PreviewMouseUp
        UpdateRequired = True
    End Sub

    Public Sub New()
        ' Set before the first Ctab so that the first cache update builds both analyzers.
        Me.UpdateRequired = True
        ' 此调用是设计器所必需的。
        InitializeComponent()

        ' 在 InitializeComponent() 调用之后添加任何初始化。

    End Sub
    Dim KW As IEnumerable(Of String) = New String() {"Of String", "As String", "string ", "(?<=<)string(?=>)", "Of Integer", "As Integer", "int ", "(?<=<)int(?=>)", "Of Single", "As Single", "float ", "(?<=<)float(?=>)", "As Boolean", "bool ", "Dim ", " As "}
    Dim SecKW As IEnumerable(Of String) = New String() {"IEnumerable(?=\()", "IEnumerable(?=<)", "ClassID ", "Percentage ", " ClassID", " Percentage"}

    ''' <summary>
    ''' Runs the analyzer's Check on the thread pool; the Await resumes on the UI thread, where the
    ''' list is set with faults first and then warnings. Callers don't wait for it, and a failure is
    ''' logged with the list left as it was.
    ''' </summary>
    Private Async Sub CheckFile(chk As INIAnalizer)
        Dim result As New List(Of INIAnalizeInfo)
        Try
            Dim checkResult = Await Task.Run(Function() chk.Check)
            result.AddRange(checkResult.Fault)
            result.AddRange(checkResult.Warning)
            Me.ErrorView.ItemsSource = result
        Catch ex As Exception
            MCOMM.DbgOut("检查失败:" & ex.Message, "错误")
        End Try
    End Sub

    ''' <summary>
    ''' Tick handler: refreshes the cache, reloads and shows the completion list of the current tab
    ''' from curana, and then checks the text on a dedicated thread.
    ''' </summary>
    Public Async Sub AutoCheckCode() Handles LazyCheck.Tick
        UpdateAnalysisCache()
        ' Returning here leaves the timer running, so the tick retries every second until the
        ' previous check thread sets IsFinished.
        If Not IsFinished Then
            MCOMM.DbgOut("等待操作完成...", "信息")
            Return
        End If
        IsFinished = False
        ' The text and the compare mode are read here on the UI thread and handed to the worker
        ' thread as plain values.
        Dim cktext As String
        Dim cmp As Boolean = CompareText.IsChecked
        If curtab <> MCOMM.Ra2TextTab.Rules Then
            If curtab = MCOMM.Ra2TextTab.Ai Then
                Await InpAI.Reload(curana)
                Me.InpAI.ViewList()
                cktext = Me.Tai.Text
                MCOMM.chkstate = MCOMM.chkstate_ai
            ElseIf curtab = MCOMM.Ra2TextTab.Art Then
                Await InpAr.Reload(curana)
                Me.InpAr.ViewList()
                cktext = Me.Tar.Text
                MCOMM.chkstate = "Tar"
            Else
                Await InpRa.Reload(curana)
                Me.InpRa.ViewList()
                cktext = Me.Tra.Text
                MCOMM.chkstate = "Tra"

            End If
        Else
            Await InpRu.Reload(curana)
            Me.InpRu.ViewList()
            cktext = Me.TRu.Text
            MCOMM.chkstate = MCOMM.chkstate_rules


        End If

        ' Builds the analyzer that matches the tab: AI and art take the cached rules analyzer as
        ' reference, ra2 uses a plain INIAnalizer, and rules gets a fresh RulesAnalizer. Results
        ' go back to the UI through BeginInvoke.
        Dim t As New Thread(Sub()

                                 Dim chk As INIAnalizer
                                 If Me.curtab <> MCOMM.Ra2TextTab.Rules Then
                                     If Me.curtab = MCOMM.Ra2TextTab.Ai Then
                                         chk = New AIAnalizer(cktext, Me.currulesana, cmp)
                                     ElseIf curtab = MCOMM.Ra2TextTab.Art Then
                                         chk = New ArtAnalizer(cktext, Me.currulesana, cmp)
                                     Else
                                         chk = New INIAnalizer(cktext, cmp)
                                     End If
                                 Else

                                     chk = New RulesAnalizer(cktext, cmp)
                                 End If


                                 Dim result As New List(Of INIAnalizeInfo)
                                 Dim checkResult = chk.Check()
                                 result.AddRange(checkResult.Fault)
                                 result.AddRange(checkResult.Warning)
                                 Me.Dispatcher.BeginInvoke(Sub()
                                                               Me.ErrorView.ItemsSource = result
                                                           End Sub)
                                 SyncLock New Object
                                     IsFinished = True
                                 End SyncLock

                             End Sub)
        t.Start()
        ' Stopping here means the next keystroke starts a new one-second wait.
        Me.LazyCheck.Stop()
    End Sub


    ''' <summary>
    ''' The compare mode is read on the UI thread; the lookup runs on the thread pool against the
    ''' rules analyzer on the rules tab and against curana on every other tab.
    ''' </summary>
    Public Async Function GetHelpFromCache(tx As String) As Task(Of String)
        Dim cmp As Boolean = CompareText.IsChecked
        Return Await Task.Run(Function() New HelpDataProvider().DeepAnalizeFormatUsage(tx, tx, If(curtab = MCOMM.Ra2TextTab.Rules, currulesana, curana), cmp).Trim())
    End Function
    ''' <summary>
    ''' When Xj5checkbox2 is checked, shows help for the text under the pointer. An index of -1
    ''' means the pointer is not over text, and the tooltip is hidden. A line such as "Strength=100
    ''' ;hp" is cut at its last semicolon to "Strength=100", and "[Foo]" becomes the section name
    ''' Foo.
    ''' </summary>
    Private Async Sub TXSPreviewMouseMove(sender As Object, e As MouseEventArgs) Handles TRu.PreviewMouseMove, Tar.PreviewMouseMove, Tai.PreviewMouseMove, Tra.PreviewMouseMove
        Dim tx As TextBox
        Dim txtb As TextBlock
        If Me.Xj5checkbox2.IsChecked Then
            tx = CType(sender, TextBox)
            UpdateAnalysisCache()
            Dim index = tx.GetCharacterIndexFromPoint(e.GetPosition(tx), False)
            If index <> -1 Then
                Dim ln As String = tx.GetLineText(tx.GetLineIndexFromCharacterIndex(index)).Trim
                If ln.Contains(";") Then
                    ln = ln.Substring(0, ln.LastIndexOf(";")).Trim
                End If
                If ln.StartsWith("[") AndAlso ln.EndsWith("]") Then
                    ln = ln.Substring(1, ln.Length - 2)

                    txtb = CType(Me.ttp.Content, TextBlock)
                    txtb.Text = "(主键)" & vbCrLf & Await GetHelpFromCache(ln)
                    Call New CodeColor(txtb).Color()
                    Me.ttp.IsOpen = True
                Else

                    ' For other lines, the word under the pointer goes to the provider for that
                    ' box, and the ra2 box gets an empty string.
                    Dim provider As IHelpProvider
                    Dim wd As String = tx.Text.SelectWord(index)

                    Dim str1 As String
                    Select Case tx.Name
                        Case "TRu"
                            provider = New RulesHelpProvider
                            str1 = provider.GetHelpText(wd)
                        Case "Tai"
                            provider = New AIHelpProvider
                            str1 = provider.GetHelpText(wd)
                        Case "Tar"
                            provider = New ArtHelpProvider
                            str1 = provider.GetHelpText(wd)
                        Case Else
                            str1 = String.Empty
                    End Select

                    ' Provider text without a CRLF followed by the usage heading counts as no
                    ' help. It is then replaced by a comment tag when the pointer is inside a
                    ' comment, or by inferred usage from the analyzer when the word is not blank;
                    ' otherwise the text stays as it was.
                    If String.IsNullOrEmpty(str1) OrElse Not str1.Contains(vbCrLf & "用法") Then
                        If tx.Text.IsComment(index) Then
                            str1 = "(注释)"
                        Else
                            If Not String.IsNullOrWhiteSpace(wd) Then
                                str1 = "推测的用法:" & vbCrLf & Await GetHelpFromCache(wd)
                            End If
                        End If
                    End If
                    txtb = CType(Me.ttp.Content, TextBlock)
                    txtb.Text = str1
                    Call New CodeColor(txtb).Color()
                    Me.ttp.IsOpen = True
                End If

            Else
                CType(Me.ttp.Content, TextBlock).Text = "(无提示)"
                Me.ttp.IsOpen = False

            End If
        End If
    End Sub

End Class
