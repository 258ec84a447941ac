Imports System.Windows.Input

''' <summary>
''' 在当前标签的文本中查找：从上次找到的行之后往下，到末尾再从头开始。
''' </summary>
Public Class FindStr
    ''' <summary>
    ''' 上次找到的行(从1开始)，0为还没有找到。
    ''' </summary>
    Private LastLine As Integer = 0

    Private Sub FindStr_Loaded() Handles Me.Loaded
        ' The handler is attached only while this window is open and removed on Closed, so a
        ' closed find window stops reacting to text sent for others.
        AddHandler MCOMM.EGotiniText, AddressOf GotText
    End Sub

    Private Sub FindStr_Closed() Handles Me.Closed
        RemoveHandler MCOMM.EGotiniText, AddressOf GotText
    End Sub

    Private Sub Grid1_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles Grid1.PreviewMouseLeftButtonDown
        If e.OriginalSource Is Grid1 Then Me.DragMove()
    End Sub

    Private Sub BtnClose_PreviewMouseLeftButtonDown() Handles BtnClose.PreviewMouseLeftButtonDown
        Me.Close()
    End Sub

    ''' <summary>
    ''' MainWindow answers with MCOMM.GotiniText, which raises EGotiniText.
    ''' </summary>
    Private Sub BtnFind_PreviewMouseLeftButtonUp() Handles BtnFind.PreviewMouseLeftButtonUp
        If TxtFind.Text.Length = 0 Then
            MCOMM.DbgOut("查找内容为空", "警告")
            Return
        End If
        MCOMM.GetiniText(MCOMM.curtab)
    End Sub

    Private Sub GotText(text As String)
        ' Splitting on both CRLF and LF keeps line numbers in step with the editor's lines.
        Dim lines = text.Split({vbCrLf, vbLf}, StringSplitOptions.None)
        For n = 0 To lines.Length - 1
            ' LastLine, the 1-based line of the last hit, is also the 0-based index of the line
            ' after it, so the scan starts there and wraps. With 10 lines and LastLine 8 it checks
            ' 8, 9, 0 … 7, so the last hit's own line comes last.
            Dim i = (LastLine + n) Mod lines.Length
            If lines(i).Contains(TxtFind.Text) Then
                LastLine = i + 1
                ' The tab index picks the box name in the order 0 rules, 1 art, 2 ai, 3 ra2, the
                ' same order MainWindow.GetiniTextProc uses.
                MCOMM.GotoLine(LastLine, {"TRu", "Tar", "Tai", "Tra"}(MCOMM.curtab))
                Return
            End If
        Next
        MCOMM.DbgOut("未找到:" & TxtFind.Text, "警告")
    End Sub
End Class
