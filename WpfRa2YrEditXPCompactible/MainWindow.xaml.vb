' Drives the main editor window, where four INI text boxes inside T1 (rules, art, ai and ra2) are
' shown one at a time, loaded from and saved to a project, checked for faults and given hover
' help. A project is read as key=path lines, and loadproject hands each file to LoadTxt, which
' streams it into its box from a worker thread and then fires a shared counter callback; the call
' that brings the counter to 4 sets LoadComplete and re-runs Ctab. Ctab marks the analysis cache
' dirty, lets Stab show the chosen box and rebuild curana and currulesana through
' UpdateAnalysisCache, then runs CheckFile into ErrorView. Typing starts LazyCheck, whose tick
' runs AutoCheckCode to refresh the Ime completion list and repeat the check on a worker thread.
' UpdateRequired, curtab, LoadComplete and the two analyzers are shared by all of these, and
' Loaded must build the four Ime objects before its first Ctab call, since Ctab touches them.
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Threading
Imports WpfRa2YrEditXPCompactible.AnalysisHelper
Class MainWindow
    ''' <summary>
    ''' AutoCheckCode sets this False when it starts a check thread and the thread sets it True at
    ''' the end; while it is False, later ticks log a wait message instead of starting another
    ''' thread.
    ''' </summary>
    Private Shared IsFinished As Boolean = True
    ''' <summary>
    ''' Zoom factor applied to both axes of T1, changed in steps of 0.05 by the zoom buttons.
    ''' </summary>
    Private scaleT1 As Double = 1
    ''' <summary>
    ''' Counts close attempts: 0 means the next close is only armed, 1 means the next close shuts
    ''' the application down. It falls back to 0 two seconds after arming.
    ''' </summary>
    Private exit1 As Integer = 0
    ''' <summary>
    ''' One completion helper per text box (rules, ra2, art, ai), created in MainWindow_Loaded; Ctab
    ''' hides all four lists and AutoCheckCode reloads the one for the current tab.
    ''' </summary>
    Private InpRu As Ime
    Private InpRa As Ime
    Private InpAr As Ime
    Private InpAI As Ime
    ''' <summary>
    ''' The visible text box. Stab sets it, UpdateAnalysisCache analyzes its text, and a
    ''' double-click on an error jumps inside it.
    ''' </summary>
    Private curtx As TextBox
    Private curtab As MCOMM.Ra2TextTab
    ''' <summary>
    ''' Stays False until every LoadTxt callback of a load has run; until then Ctab switches tabs
    ''' but runs no check, and UpdateAnalysisCache does not build a missing currulesana unless the
    ''' cache is dirty.
    ''' </summary>
    Private LoadComplete As Boolean = False

    ''' <summary>
    ''' Selecting a file raises FileOk, which calls loadproject; FileName is also set by loadproject
    ''' and reused as the label in load and save log messages.
    ''' </summary>
    Private WithEvents OpenProject As New Microsoft.Win32.OpenFileDialog With {
        .Filter = "Ra2修改工程|*.Ra2Proj",
        .Title = "打开工程"
        }
    ''' <summary>
    ''' Starts disabled. The first text input of a burst starts it, and AutoCheckCode stops it after
    ''' starting a check, so a check runs about one second after typing begins rather than after it
    ''' ends.
    ''' </summary>
    Private WithEvents LazyCheck As New System.Windows.Threading.DispatcherTimer With {
        .IsEnabled = False,
        .Interval = TimeSpan.FromSeconds(1)
        }

    ''' <summary>
    ''' Single tooltip shared by all text boxes. The hover handler rewrites its TextBlock for each
    ''' word, and the TextBlock wraps at half the primary screen width.
    ''' </summary>
    Private ttp As New Controls.ToolTip With {
       .Content = New TextBlock With {
        .Foreground = Brushes.Black,
        .MaxWidth = SystemParameters.FullPrimaryScreenWidth / 2,
        .TextWrapping = TextWrapping.Wrap
        }
       }
    Private KW As IEnumerable(Of String) = {"Of String", "As String", "string ", "(?<=<)string(?=>)", "Of Integer", "As Integer", "int ", "(?<=<)int(?=>)", "Of Single", "As Single", "float ", "(?<=<)float(?=>)", "As Boolean", "bool ", "Dim ", " As "}
    Private SecKW As IEnumerable(Of String) = {"IEnumerable(?=\()", "IEnumerable(?=<)", "ClassID ", "Percentage ", " ClassID", " Percentage"}
    Private Sub W8btn7_PreviewMouseDown() Handles W8btn7.PreviewMouseDown, RepeatButton2.Click
        '缩小
        If scaleT1 > 0 Then
            scaleT1 -= 0.05
        End If
        ' A new LayoutTransform, rather than a render transform, makes T1 take part in layout at
        ' its scaled size.
        T1.LayoutTransform = New ScaleTransform(scaleT1, scaleT1)
    End Sub

    Private Sub W8btn8_PreviewMouseDown() Handles W8btn8.PreviewMouseDown, RepeatButton1.Click
        '放大
        scaleT1 += 0.05
        T1.LayoutTransform = New ScaleTransform(scaleT1, scaleT1)
    End Sub
    Private Sub W8btn9_PreviewMouseDown() Handles W8btn9.PreviewMouseDown
        '退出
        Me.Close()
    End Sub

    ''' <summary>
    ''' Two-step close. The first request cancels the close and arms exit1 for two seconds, and a
    ''' second request inside that window shuts down the whole application.
    ''' </summary>
    Private Sub MainWindow_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
        If exit1 = 1 Then
            My.Application.Shutdown()
        Else
            exit1 += 1
            Title = "再按一次会退出。"
            MCOMM.DbgOut("再按一次会退出。", "信息")
            ' The two-second wait runs in the lambda passed to TaskXP.RunContinue, and the reset
            ' of exit1 and the title goes back through Dispatcher.BeginInvoke because Title
            ' belongs to the UI thread.
            TaskXP.RunContinue(Sub()
                                   Thread.Sleep(2000)
                                   Dispatcher.BeginInvoke(Sub()
                                                              exit1 = 0
                                                              Title = "Ra2修改帮助-Cynera-ra2helper@mail.example"
                                                              MCOMM.DbgOut("解除状态:再按一次会退出。", "信息")
                                                          End Sub)
                               End Sub)

            ' Keeps the window open on the first request.
            e.Cancel = True
        End If

    End Sub

    ''' <summary>
    ''' Handler for MCOMM.EDbgOut. It picks a colour from the type tag (the error tag red, the
    ''' warning tag orange-red, anything else blue) and appends a row of tag, grey bar and text to
    ''' LstInstant. The row is built inside BeginInvoke so the method can be called from worker
    ''' threads, as the load callbacks do.
    ''' </summary>
    Private Sub AddInstant(ByVal text As String, Optional ByVal tp As String = "消息")
        Dim br As Brush
        Select Case tp
            Case "错误"
                br = Brushes.Red
            Case "警告"
                br = Brushes.OrangeRed
            Case Else
                br = Brushes.Blue
        End Select
        Dispatcher.BeginInvoke(Sub()
                                   Dim sp As New VirtualizingStackPanel With {
                                       .Orientation = Controls.Orientation.Horizontal
                               }
                                   sp.Children.Add(New TextBlock With {
                                .Text = tp,
                                .Foreground = br
                                   })
                                   sp.Children.Add(New Rectangle With {
                                       .Fill = Brushes.Gray,
                                       .Width = 2,
                                       .VerticalAlignment = VerticalAlignment.Stretch
                                   })
                                   sp.Children.Add(New TextBlock With {
                                .Text = text
                                   })
                                   LstInstant.Items.Add(sp)
                               End Sub)
    End Sub
    ''' <summary>
    ''' Builds the ErrorView columns, sizes the window to the work area, creates the completion
    ''' helpers, opens the Rules tab and subscribes to the MCOMM events that let other windows drive
    ''' this one.
    ''' </summary>
    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim gv = CType(ErrorView.View, GridView)
        ' Each entry maps a property name of INIAnalizeInfo (the key, bound as the column path) to
        ' its display header (the value).
        For Each kp In DataGridDisplayNameAttribute.GetValueDicFromType(GetType(INIAnalizeInfo))
            gv.Columns.Add(New GridViewColumn With {
                           .Header = kp.Value,
                           .DisplayMemberBinding = New Binding With {
                           .Path = New PropertyPath(kp.Key)
                           }
                    })
        Next
        ' Default before any tab switch; Stab replaces it with whichever child matches the tab
        ' name.
        curtx = TRu
        MaxHeight = SystemParameters.WorkArea.Height
        Height = MaxHeight
        MaxWidth = SystemParameters.WorkArea.Width
        Width = MaxWidth

        ' The help callback gives Ime an unstarted Task(Of String) that wraps GetHelpFromCache.
        ' The ra2 box gets no help provider (Nothing).
        InpRu = New Ime(TRu, AutoCompSel, New RulesHelpProvider, Function(s As String) New Task(Of String)(Function() GetHelpFromCache(s)))

        InpRa = New Ime(Tra, AutoCompSelRa, Nothing, Function(s As String) New Task(Of String)(Function() GetHelpFromCache(s)))

        InpAI = New Ime(Tai, AutoCompSelAI, New AIHelpProvider, Function(s As String) New Task(Of String)(Function() GetHelpFromCache(s)))

        InpAr = New Ime(Tar, AutoCompSelAr, New ArtHelpProvider, Function(s As String) New Task(Of String)(Function() GetHelpFromCache(s)))


        ' Must follow the four Ime constructions, because Ctab sets ListVisible on each of them.
        ' LoadComplete is still False here, so no check runs yet.
        Ctab(MCOMM.Ra2TextTab.Rules)

        ' Records the current window bounds in MCOMM.w1startpt before the window is moved to the
        ' top-left corner.
        MCOMM.w1startpt.X = Left
        MCOMM.w1startpt.Y = Top
        MCOMM.w1startpt.Height = ActualHeight
        MCOMM.w1startpt.Width = ActualWidth
        Xj5checkbox3.IsChecked = True
        Me.Top = 0
        Me.Left = 0
        ' These MCOMM events let other windows load a project, jump to a line, switch tab, ask for
        ' a tab's text, log messages and clear the log.
        AddHandler MCOMM.ELoadProj, AddressOf loadproject
        AddHandler MCOMM.EGotoLine, AddressOf GotoLn

        AddHandler MCOMM.ERemoteCtab, AddressOf Ctab
        AddHandler MCOMM.EGetiniText, AddressOf GetiniTextProc
        AddHandler MCOMM.EDbgOut, AddressOf AddInstant
        ' Clearing goes through the dispatcher so the event can be raised from any thread.
        AddHandler MCOMM.EDbgCls, Sub() Dispatcher.BeginInvoke(Sub() LstInstant.Items.Clear())
        Xj5checkbox4.IsChecked = True
        Xj5checkbox5.IsChecked = False
        Xj5checkbox1.IsChecked = True
        Xj5checkbox2.IsChecked = True
        ' Matches Xj5checkbox4 being checked above; its handler later passes the state the click
        ' is about to produce.
        MCOMM.DingIns(True)
        T1.ToolTip = ttp
    End Sub

    ''' <summary>
    ''' Answers MCOMM.EGetiniText by passing the requested tab's text to MCOMM.GotiniText. An index
    ''' outside the four tabs is only logged.
    ''' </summary>
    Private Sub GetiniTextProc(idx As Integer)
        Select Case idx
            Case MCOMM.Ra2TextTab.Rules
                MCOMM.GotiniText(TRu.Text)
            Case MCOMM.Ra2TextTab.Art
                MCOMM.GotiniText(Tar.Text)
            Case MCOMM.Ra2TextTab.Ai
                MCOMM.GotiniText(Tai.Text)
            Case MCOMM.Ra2TextTab.Ra2
                MCOMM.GotiniText(Tra.Text)
            Case Else
                MCOMM.DbgOut(idx.ToString, "信息")
        End Select

    End Sub

    Private Sub GotoLn(ByVal line As Integer, tbname As String)
        Try
            For Each tb3 As TextBox In T1.Children
                If tb3.Name = tbname Then
                    ' The window gets focus first so that the box's focus, and with it the
                    ' selection, is visible.
                    Me.Focus()
                    tb3.Focus()
                    line -= 1

                    tb3.Select(tb3.GetCharacterIndexFromLineIndex(line), tb3.GetLineText(line).Length)

                    tb3.ScrollToLine(line)
                End If
            Next
        Catch ex As Exception
            MCOMM.DbgOut(ex.Message, "信息")
        End Try
    End Sub
    ''' <summary>
    ''' Shows only the child of T1 whose Name matches, collapses the rest and makes the match curtx,
    ''' then refreshes the analysis cache for it.
    ''' </summary>
    Private Sub Stab(ByVal name As String)
        For Each tb1 As TextBox In T1.Children
            If tb1.Name = name Then
                curtx = tb1
                tb1.Visibility = Windows.Visibility.Visible
            Else
                tb1.Visibility = Windows.Visibility.Collapsed
            End If
        Next
        UpdateAnalysisCache()
    End Sub
    ''' <summary>
    ''' curana analyzes curtx's text; currulesana analyzes TRu and is handed to the art and AI
    ''' analyzers and to the Rules-tab help as reference data. Both are rebuilt only by
    ''' UpdateAnalysisCache.
    ''' </summary>
    Dim curana As INIAnalizer
    Dim currulesana As RulesAnalizer
    ''' <summary>
    ''' Dirty flag set by text edits, the compare toggle, tab switches and loads, and cleared only
    ''' by UpdateAnalysisCache.
    ''' </summary>
    Private UpdateRequired As Boolean = True
    Private Sub UpdateAnalysisCache()
        If UpdateRequired Then
            curana = New INIAnalizer(curtx.Text, CompareText.IsChecked)
        End If
        ' AndAlso binds tighter than OrElse, so this reads (currulesana Is Nothing AndAlso
        ' LoadComplete) OrElse UpdateRequired. The rebuild also needs the Rules tab to be current,
        ' so on other tabs the last rules analysis stays in use.
        If currulesana Is Nothing AndAlso LoadComplete OrElse UpdateRequired Then
            If curtab = MCOMM.Ra2TextTab.Rules Then
                currulesana = New RulesAnalizer(TRu.Text, CompareText.IsChecked)
            End If
        End If
        UpdateRequired = False
    End Sub
    ''' <summary>
    ''' Public entry for tab switching, also reached through MCOMM.ERemoteCtab. It records the tab
    ''' in both curtab and MCOMM.curtab, marks the cache dirty, hides every completion list, bolds
    ''' the matching button and shows the box. Once loading has finished and Xj5checkbox1 is on, it
    ''' runs a check for that tab.
    ''' </summary>
    Public Sub Ctab(ByVal index As MCOMM.Ra2TextTab)
        curtab = index
        UpdateRequired = True
        MCOMM.curtab = index
        InpRu.ListVisible = False
        InpRa.ListVisible = False
        InpAI.ListVisible = False
        InpAr.ListVisible = False
        Select Case index
            Case MCOMM.Ra2TextTab.Rules
                W8btn2.TextFontWeight = FontWeights.Heavy
                W8btn3.TextFontWeight = FontWeights.Light
                W8btn4.TextFontWeight = FontWeights.Light
                W8btn5.TextFontWeight = FontWeights.Light
                Stab("TRu")
                If LoadComplete AndAlso Xj5checkbox1.IsChecked Then
                    ' Stab has just rebuilt currulesana, since curtab is Rules and UpdateRequired
                    ' was set above.
                    CheckFile(currulesana)
                End If
            Case MCOMM.Ra2TextTab.Art
                W8btn2.TextFontWeight = FontWeights.Light
                W8btn3.TextFontWeight = FontWeights.Heavy
                W8btn4.TextFontWeight = FontWeights.Light
                W8btn5.TextFontWeight = FontWeights.Light
                Stab("Tar")
                If LoadComplete AndAlso Xj5checkbox1.IsChecked Then
                    ' The art and AI checks use whatever currulesana was last built on the Rules
                    ' tab, or Nothing if none was built.
                    CheckFile(New ArtAnalizer(Tar.Text, currulesana, CompareText.IsChecked))
                End If
            Case MCOMM.Ra2TextTab.Ai
                W8btn2.TextFontWeight = FontWeights.Light
                W8btn3.TextFontWeight = FontWeights.Light
                W8btn4.TextFontWeight = FontWeights.Heavy
                W8btn5.TextFontWeight = FontWeights.Light
                Stab("Tai")
                If LoadComplete AndAlso Xj5checkbox1.IsChecked Then
                    CheckFile(New AIAnalizer(Tai.Text, currulesana, CompareText.IsChecked))
                End If
            Case MCOMM.Ra2TextTab.Ra2
                W8btn2.TextFontWeight = FontWeights.Light
                W8btn3.TextFontWeight = FontWeights.Light
                W8btn4.TextFontWeight = FontWeights.Light
                W8btn5.TextFontWeight = FontWeights.Heavy
                Stab("Tra")
                If LoadComplete AndAlso Xj5checkbox1.IsChecked Then
                    CheckFile(New INIAnalizer(Tra.Text, CompareText.IsChecked))
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Pressing the left button on Grid1 or on W8btn0 drags the whole window.
    ''' </summary>
    Private Sub Grid1_PreviewMouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles Grid1.PreviewMouseLeftButtonDown
        DragMove()
    End Sub

    Private Sub W8btn1_PreviewMouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles W8btn1.PreviewMouseLeftButtonUp
        ' The popup opens on button release, and any mouse-up inside it closes it again.
        Pop1.IsOpen = True
    End Sub

    Private Sub W8btn0_PreviewMouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles W8btn0.PreviewMouseLeftButtonDown
        DragMove()
    End Sub

    Private Sub Pop1_PreviewMouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles Pop1.PreviewMouseUp
        Pop1.IsOpen = False
    End Sub
    Private Sub W8btn2_PreviewMouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles W8btn2.PreviewMouseLeftButtonDown
        Ctab(MCOMM.Ra2TextTab.Rules)
    End Sub
    Private Sub W8btn3_PreviewMouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles W8btn3.PreviewMouseLeftButtonDown
        Ctab(MCOMM.Ra2TextTab.Art)
    End Sub
    Private Sub W8btn4_PreviewMouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles W8btn4.PreviewMouseLeftButtonDown
        Ctab(MCOMM.Ra2TextTab.Ai)
    End Sub

    Private Sub W8btn5_PreviewMouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles W8btn5.PreviewMouseLeftButtonDown

        Ctab(MCOMM.Ra2TextTab.Ra2)
    End Sub

    Private Sub W8btn6_PreviewMouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles W8btn6.PreviewMouseLeftButtonDown
        MCOMM.DbgClear()
    End Sub

    ''' <summary>
    ''' PreviewMouseDown fires before the checkbox toggles, so an unchecked box here means it is
    ''' being checked, which opens WinInstant owned by this window; unchecking calls MCOMM.DbgEnd.
    ''' The window bounds are recorded first in both cases.
    ''' </summary>
    Private Sub Xj5checkbox3_PreviewMouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles Xj5checkbox3.PreviewMouseLeftButtonDown
        MCOMM.w1startpt.X = Left
        MCOMM.w1startpt.Y = Top
        MCOMM.w1startpt.Height = ActualHeight
        MCOMM.w1startpt.Width = ActualWidth
        If Not Xj5checkbox3.IsChecked Then
            Dim w1 As Window = New WinInstant
            w1.Owner = Me
            w1.Show()
        Else
            MCOMM.DbgEnd()
        End If
    End Sub
    Private Sub Popen_PreviewMouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles Popen.PreviewMouseLeftButtonDown
        ' Loading is done by the FileOk handler, not by ShowDialog's return.
        OpenProject.ShowDialog()
    End Sub
    ''' <summary>
    ''' A project is text whose CRLF-separated lines read key=path, with anything after a ' dropped.
    ''' For "rules=a.ini", the key is "rules" and the path is "a.ini" (the text between the first
    ''' and second =). Only the keys ra2, rules, art and ai load anything, and hit testing stays off
    ''' until every file has arrived.
    ''' </summary>
    Private Sub loadproject(ByVal path As String)
        Try
            IsHitTestVisible = False
            ' The raw project text is kept in MCOMM.currentproj, which SaveAllBase parses again to
            ' find where to write.
            MCOMM.currentproj = Clsini.ReadAllText(path, 0)
            OpenProject.FileName = path
            Dim pc As Integer
            Dim projlines As String() = Split(MCOMM.currentproj, vbCrLf)
            MCOMM.DbgOut("正在加载工程文件:" & OpenProject.FileName, "信息")
            ' pc starts at 4 less the number of files the project names, so the last of their
            ' callbacks brings it to 4 however many there are.
            pc = 4 - projlines.Count(Function(s) {"ra2", "rules", "art", "ai"}.Contains(Split(Split(s, "'")(0), "=")(0)))
            ' Each LoadTxt call runs this once from its worker thread and counts pc up; the call
            ' that brings pc to 4 ends loading, re-enables input and re-runs Ctab on the current
            ' tab.
            Dim pcb = Sub()
                          If Interlocked.Increment(pc) = 4 Then
                              MCOMM.DbgOut("已加载文本", "信息")
                              LoadComplete = True
                              UpdateRequired = True
                              Dispatcher.Invoke(Sub()
                                                    IsHitTestVisible = True
                                                End Sub)
                              Dispatcher.BeginInvoke(Sub() Ctab(curtab))
                          End If
                      End Sub
            ' Each matching line starts its own LoadTxt thread; two lines with the same key both
            ' count and both fill the same box.
            For Each s In projlines
                Select Case Split(Split(s, "'")(0), "=")(0)
                    Case "ra2"
                        LoadTxt(Tra, Clsini.ReadAllText(Split(Split(s, "'")(0), "=")(1), 0), pcb, 5000)
                    Case "rules"
                        LoadTxt(TRu, Clsini.ReadAllText(Split(Split(s, "'")(0), "=")(1), 0), pcb, 5000)
                    Case "art"
                        LoadTxt(Tar, Clsini.ReadAllText(Split(Split(s, "'")(0), "=")(1), 0), pcb, 5000)
                    Case "ai"
                        LoadTxt(Tai, Clsini.ReadAllText(Split(Split(s, "'")(0), "=")(1), 0), pcb, 5000)
                End Select

            Next
            ' A project that names no file gets no callback, so input comes back here.
            If pc = 4 Then IsHitTestVisible = True
            MCOMM.DbgOut("加载中,请稍候:" & OpenProject.FileName, "信息")
        Catch
            ' Err holds the exception just caught. Input is re-enabled here, but any LoadTxt
            ' threads already started keep running.
            MCOMM.DbgOut("无法加载工程:" & Err.Description & ",错误代码:" & Err.Number, "错误")
            IsHitTestVisible = True
        End Try
    End Sub
    Private Sub projfileok() Handles OpenProject.FileOk
        loadproject(OpenProject.FileName)
    End Sub
    ''' <summary>
    ''' Clears the box on the calling thread, then a worker posts slices of blocksize characters
    ''' through BeginInvoke, pausing 1 ms between them. With 12000 characters and blocksize 5000, i
    ''' runs 0, 5000 and 10000, posting Mid at 1, 5001 and 10001, and the last slice holds 2000
    ''' characters. An empty string posts one empty slice. The worker then marks the cache dirty and
    ''' runs the callback on its own thread.
    ''' </summary>
    Private Sub LoadTxt(tb As TextBox, str As String, LoadedCallback As ThreadStart, Optional blocksize As Integer = 5000)
        tb.Text = ""
        Dim t As New Thread(Sub()
                                For i As Integer = 0 To str.Length Step blocksize
                                    ' Mid is 1-based, hence i + 1. The value is copied per
                                    ' iteration so each queued append keeps its own start.
                                    Dim start = i + 1
                                    Dispatcher.BeginInvoke(Sub() tb.AppendText(Mid(str, start, blocksize)))
                                    Thread.Sleep(1)
                                Next
                                Thread.Sleep(100)
                                UpdateRequired = True
                                ' Runs on the worker thread, which is why both load callbacks use
                                ' Interlocked and the dispatcher.
                                LoadedCallback.Invoke()
                            End Sub)
        t.Start()
    End Sub
    Private Sub tappend(tb As TextBox, str As String)
        Dispatcher.Invoke(Sub()
                          End Sub)
    End Sub
    ''' <summary>
    ''' Entering the ra2 box applies Xj5checkbox2 to AutoWordSelection on every box in T1, not just
    ''' this one.
    ''' </summary>
    Private Sub Tra_MouseEnter(sender As Object, e As MouseEventArgs) Handles Tra.MouseEnter
        If Xj5checkbox2.IsChecked Then
            For Each tx As TextBox In T1.Children
                tx.AutoWordSelection = True
            Next
        Else
            For Each tx As TextBox In T1.Children
                tx.AutoWordSelection = False
            Next
        End If
    End Sub
    Private Sub Pnew_PreviewMouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles Pnew.PreviewMouseLeftButtonDown
        Dim w1 As New Winnewproj
        w1.Show()
    End Sub
    ''' <summary>
    ''' Needs a loaded project. It re-reads the same key=path lines as loadproject and writes each
    ''' tab's current text to the path under its key; lines with other keys are skipped. Any failure
    ''' is caught and logged.
    ''' </summary>
    Private Sub SaveAllBase()
        Try
            If MCOMM.currentproj.Length = 0 Then
                MCOMM.DbgOut("工程未加载，无法保存", "错误")
                Return
            End If
            Dim projlines As String() = Split(MCOMM.currentproj, vbCrLf)
            MCOMM.DbgOut("正在读取工程文件以保存:" & OpenProject.FileName, "信息")
            For Each s In projlines
                Select Case Split(Split(s, "'")(0), "=")(0)
                    Case "ra2"
                        Clsini.WriteAllText(Tra.Text, Split(Split(s, "'")(0), "=")(1), 0)
                    Case "rules"
                        Clsini.WriteAllText(TRu.Text, Split(Split(s, "'")(0), "=")(1), 0)
                    Case "art"
                        Clsini.WriteAllText(Tar.Text, Split(Split(s, "'")(0), "=")(1), 0)
                    Case "ai"
                        Clsini.WriteAllText(Tai.Text, Split(Split(s, "'")(0), "=")(1), 0)
                End Select
            Next
            MCOMM.DbgOut("写入完成:" & OpenProject.FileName, "信息")
        Catch
            MCOMM.DbgOut("无法加载工程:" & Err.Description & "错误代码:" & Err.Number, "错误")
        End Try
    End Sub
    Private Sub SaveAll() Handles Psave.PreviewMouseLeftButtonDown
        SaveAllBase()
    End Sub

    Private Sub Window_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        ' Modifiers must equal Control exactly, so Ctrl+Shift+S or Ctrl+Shift+F does nothing here.
        If e.Key = Key.S And Keyboard.Modifiers = ModifierKeys.Control Then
            SaveAllBase()
        ElseIf e.Key = Key.F And Keyboard.Modifiers = ModifierKeys.Control Then
            Dim w2 As New FindStr
            w2.Owner = Me
            w2.Show()
        End If
    End Sub

    ''' <summary>
    ''' Normalises all four boxes with Ra2IniClass.TrimLine and reloads them through LoadTxt. The
    ''' counter starts at 0 because exactly four loads are started, and the fourth callback
    ''' re-enables input and re-runs Ctab. The error list is emptied and LoadComplete is cleared
    ''' meanwhile, so no check runs mid-reload.
    ''' </summary>
    Private Sub W8btn10_PreviewMouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles W8btn10.PreviewMouseLeftButtonDown
        MCOMM.DbgOut("等待中", "信息")
        IsHitTestVisible = False
        ErrorView.ItemsSource = Nothing
        LoadComplete = False
        Dim pc As Integer = 0
        Dim pcb = Sub()
                      If Interlocked.Increment(pc) = 4 Then
                          MCOMM.DbgOut("已加载文本", "信息")
                          LoadComplete = True
                          Dispatcher.Invoke(Sub()
                                                IsHitTestVisible = True
                                            End Sub)
                          Dispatcher.BeginInvoke(Sub() Ctab(curtab))
                      End If
                  End Sub
        Dim rat As New Ra2IniClass(True, "")
        LoadTxt(TRu, rat.TrimLine(TRu.Text), pcb)
        LoadTxt(Tai, rat.TrimLine(Tai.Text), pcb)
        LoadTxt(Tar, rat.TrimLine(Tar.Text), pcb)
        LoadTxt(Tra, rat.TrimLine(Tra.Text), pcb)
    End Sub

    ''' <summary>
    ''' TaskXP.Run(Of INIAnalizeResult) returns the result itself, so this method waits for the
    ''' check. Faults are listed before warnings, and an exception from the check, including a
    ''' Nothing analyzer, is logged instead of thrown.
    ''' </summary>
    Private Sub CheckFile(chk As INIAnalizer)
        Try
            Dim errs As New List(Of INIAnalizeInfo)
            Dim result = TaskXP.Run(Of INIAnalizeResult)(Function() chk.Check)

            errs.AddRange(result.Fault)
            errs.AddRange(result.Warning)
            ErrorView.ItemsSource = errs
        Catch ex As Exception
            MCOMM.DbgOut("检查失败:" & ex.Message, "错误")
        End Try
    End Sub

    ''' <summary>
    ''' Switches to Rules and checks with a fresh RulesAnalizer whatever the state of Xj5checkbox1
    ''' or LoadComplete; its list replaces any list Ctab produced.
    ''' </summary>
    Private Sub W8btn11_PreviewMouseDown() Handles W8btn11.PreviewMouseDown
        Ctab(MCOMM.Ra2TextTab.Rules)
        CheckFile(New RulesAnalizer(TRu.Text, CompareText.IsChecked))
    End Sub

    Private Sub W8btn12_PreviewMouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles W8btn12.PreviewMouseLeftButtonDown
        Dim about As New WinAbout
        about.ShowDialog()
    End Sub

    Private Sub W8btn13_PreviewMouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles W8btn13.PreviewMouseLeftButtonDown
        Dim w2 As New FindStr
        w2.Owner = Me
        w2.Show()
    End Sub

    ''' <summary>
    ''' The AI check uses the current currulesana as its rules reference.
    ''' </summary>
    Private Sub W8btn14_PreviewMouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles W8btn14.PreviewMouseLeftButtonDown
        Ctab(MCOMM.Ra2TextTab.Ai)
        CheckFile(New AIAnalizer(Tai.Text, currulesana, CompareText.IsChecked))
    End Sub

    Private Sub Slider1_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles Slider1.ValueChanged
        ' Window font size is inherited by child elements that do not set their own.
        Me.FontSize = Slider1.Value
    End Sub

    Private Sub Xj5checkbox4_PreviewMouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles Xj5checkbox4.PreviewMouseDown
        ' PreviewMouseDown runs before the toggle, so Not IsChecked is the state the click will
        ' produce.
        MCOMM.DingIns(Not Xj5checkbox4.IsChecked)
    End Sub

    Private Sub Xj5checkbox5_PreviewMouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles Xj5checkbox5.PreviewMouseDown
        ' Same reading as above: the inverted value is the checkbox state after this click.
        Me.Topmost = Not Xj5checkbox5.IsChecked
    End Sub

    ''' <summary>
    ''' Tick handler for LazyCheck. If a previous check thread is still running it returns before
    ''' LazyCheck.Stop, so the timer stays on and tries again a second later. Otherwise it reloads
    ''' the current tab's completion list from curana, sets MCOMM.chkstate and starts a worker that
    ''' checks a snapshot of the tab's text.
    ''' </summary>
    Public Sub AutoCheckCode() Handles LazyCheck.Tick
        UpdateAnalysisCache()
        If Not IsFinished Then
            MCOMM.DbgOut("等待操作完成...", "信息")
            Return
        Else
            IsFinished = False

        End If
        ' The text and the compare mode are read here on the UI thread because the worker thread
        ' below can't touch the TextBox or the checkbox.
        Dim txt As String = TRu.Text
        Dim cmpText As Boolean = CompareText.IsChecked
        ' Snapshot of the current tab's text, taken on the UI thread for the worker.
        Dim tx As String
        If curtab = MCOMM.Ra2TextTab.Rules Then
            InpRu.Reload(curana)
            InpRu.ViewList()
            tx = TRu.Text
            MCOMM.chkstate = MCOMM.chkstate_rules
        ElseIf curtab = MCOMM.Ra2TextTab.Ai Then
            InpAI.Reload(curana)
            InpAI.ViewList()
            tx = Tai.Text
            MCOMM.chkstate = MCOMM.chkstate_ai
        ElseIf curtab = MCOMM.Ra2TextTab.Art Then
            InpAr.Reload(curana)
            InpAr.ViewList()
            tx = Tar.Text
            MCOMM.chkstate = "Tar"
        Else
            InpRa.Reload(curana)
            InpRa.ViewList()
            tx = Tra.Text
            MCOMM.chkstate = "Tra"
        End If
        Dim t = New Thread(Sub()
                               Dim chk As INIAnalizer
                               ' The analyzer type follows the tab: rules, AI and art each have
                               ' their own, and ra2 falls back to the plain INIAnalizer.
                               If curtab = MCOMM.Ra2TextTab.Rules Then
                                   chk = New RulesAnalizer(tx, cmpText)
                               ElseIf curtab = MCOMM.Ra2TextTab.Ai Then
                                   chk = New AIAnalizer(tx, currulesana, cmpText)
                               ElseIf curtab = MCOMM.Ra2TextTab.Art Then
                                   chk = New ArtAnalizer(tx, currulesana, cmpText)
                               Else
                                   chk = New INIAnalizer(tx, cmpText)
                               End If
                               Dim result = chk.Check
                               Dim errs As New List(Of INIAnalizeInfo)
                               errs.AddRange(result.Fault)
                               errs.AddRange(result.Warning)
                               ' The list is built on the worker and handed to ErrorView only
                               ' through the dispatcher.
                               Dispatcher.BeginInvoke(Sub() ErrorView.ItemsSource = errs)
                               SyncLock New Object
                                   IsFinished = True
                               End SyncLock
                           End Sub)
        t.Start()
        LazyCheck.Stop()

    End Sub
    ''' <summary>
    ''' Starts the timer only when checking is on and the timer is idle; keystrokes while it is
    ''' running do not restart it.
    ''' </summary>
    Private Sub TRu_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles TRu.PreviewTextInput, Tar.PreviewTextInput, Tai.PreviewTextInput, Tra.PreviewTextInput
        If Xj5checkbox1.IsChecked AndAlso Not LazyCheck.IsEnabled Then
            LazyCheck.Stop()
            LazyCheck.Start()
        End If
    End Sub
    ''' <summary>
    ''' Reads CompareText on the calling thread, then builds usage help for a word through
    ''' HelpDataProvider, passing the word as both arguments. The Rules tab uses currulesana and the
    ''' other tabs use curana, so the help reflects the last cache refresh.
    ''' </summary>
    Public Function GetHelpFromCache(ByVal tx As String) As String
        Dim cmpText As Boolean = CompareText.IsChecked
        Return TaskXP.Run(Of String)(Function()
                                         Dim result As String
                                         If curtab = MCOMM.Ra2TextTab.Rules Then
                                             result = New HelpDataProvider().DeepAnalizeFormatUsage(tx, tx, currulesana, cmpText).Trim
                                         Else
                                             result = New HelpDataProvider().DeepAnalizeFormatUsage(tx, tx, curana, cmpText).Trim
                                         End If
                                         Return result
                                     End Function
                           )
    End Function
    ''' <summary>
    ''' When hover help is on, finds the character under the pointer; False means no snapping, so
    ''' off-text positions give -1. A line such as "[Name] ;x" becomes "[Name]", then "Name", and
    ''' shows section help. Otherwise the word under the pointer is looked up by the box's own help
    ''' provider; the ra2 box has none.
    ''' </summary>
    Private Sub TXSPreviewMouseMove(sender As Object, e As Input.MouseEventArgs) Handles Tra.PreviewMouseMove, Tai.PreviewMouseMove, Tar.PreviewMouseMove, TRu.PreviewMouseMove
        If Xj5checkbox2.IsChecked Then
            Dim tx As TextBox = sender
            UpdateAnalysisCache()
            Dim st = tx.GetCharacterIndexFromPoint(e.GetPosition(tx), False)
            If st <> -1 Then
                Dim tp As String = tx.GetLineText(tx.GetLineIndexFromCharacterIndex(st)).Trim
                '行注释
                If tp.Contains(";") Then
                    ' Cuts at the last semicolon, so "a=1;b;c" keeps "a=1;b".
                    tp = tp.Substring(0, tp.LastIndexOf(";")).Trim
                End If
                If tp.StartsWith("[") AndAlso tp.EndsWith("]") Then
                    tp = tp.Substring(1, tp.Length - 2)
                    Dim tb1 = CType(ttp.Content, TextBlock)
                    tb1.Text = "(主键)" & vbCrLf & GetHelpFromCache(tp)
                    Dim cc As New CodeColor(tb1)
                    cc.Color()
                    ttp.IsOpen = True
                    Return
                End If

                Dim st1 As String = tx.Text.SelectWord(st)
                Dim cmd As String
                Select Case tx.Name
                    Case "TRu"
                        cmd = New RulesHelpProvider().GetHelpText(st1)
                    Case "Tai"
                        cmd = New AIHelpProvider().GetHelpText(st1)
                    Case "Tar"
                        cmd = New ArtHelpProvider().GetHelpText(st1)
                    Case Else
                        cmd = String.Empty
                End Select
                ' Provider text counts as full help only when it has a line break followed by the
                ' usage marker. Otherwise the tooltip shows a comment label, or usage inferred
                ' from the analysis cache for a non-blank word; a blank word leaves the provider's
                ' text as it is.
                If String.IsNullOrEmpty(cmd) OrElse Not cmd.Contains(vbCrLf & "用法") Then
                    If tx.Text.IsComment(st) Then
                        cmd = "(注释)"
                    ElseIf Not String.IsNullOrWhiteSpace(st1) Then
                        cmd = "推测的用法:" & vbCrLf & GetHelpFromCache(st1)
                    End If
                End If
                Dim tb = CType(ttp.Content, TextBlock)
                tb.Text = cmd
                Dim cc1 As New CodeColor(tb)
                cc1.Color()
                ttp.IsOpen = True
            Else
                ' Off-text positions clear and close the tooltip.
                CType(ttp.Content, TextBlock).Text = "(无提示)"
                ttp.IsOpen = False
            End If
        End If

    End Sub


    Private Sub BtnChkArt_PreviewMouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles BtnChkArt.PreviewMouseLeftButtonDown
        Ctab(MCOMM.Ra2TextTab.Art)
        CheckFile(New ArtAnalizer(Tar.Text, currulesana, CompareText.IsChecked))
    End Sub

    Private Sub btnMin_PreviewMouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles btnMin.PreviewMouseLeftButtonDown
        Try
            ' An InvalidOperationException from minimizing is swallowed and the window state is
            ' left as it was.
            WindowState = WindowState.Minimized
        Catch ex As InvalidOperationException

        End Try
    End Sub

    Private Sub TRu_LostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TRu.LostFocus,
        Tra.LostFocus, Tar.LostFocus, Tai.LostFocus
        ' Any of the four boxes losing focus closes the shared tooltip.
        ttp.IsOpen = False
    End Sub

    Private Sub ErrorView_PreviewMouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles ErrorView.PreviewMouseDoubleClick
        If ErrorView.SelectedItem IsNot Nothing Then
            Dim item As INIAnalizeInfo = ErrorView.SelectedItem
            GotoLn(If(item.LineNumber > 0, item.LineNumber, 1), curtx.Name)
        End If
    End Sub

    Private Sub TRu_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TRu.TextChanged, Tar.TextChanged, Tai.TextChanged, Tra.TextChanged
        ' Also fires for every slice LoadTxt appends, so a load leaves the cache dirty.
        UpdateRequired = True
    End Sub

    Private Sub CompareText_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs) Handles CompareText.PreviewMouseUp
        ' The compare mode is an argument of every analyzer, so toggling it makes the cache stale.
        UpdateRequired = True
    End Sub
End Class
