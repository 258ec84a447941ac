' Lets the user pick paths to four game ini files (game settings, rules, art, ai) and a project
' file, then writes those paths into the project file as key=value lines. Each browse button opens
' its own dialog, and that dialog's FileOk handler copies the chosen path into the matching text
' box. The text boxes are the only state the OK handler reads. A folder picker can fill every box
' at once, choosing plain or "md" file names by the chkra2 check box. OK writes the project, can
' load it through MCOMM.LoadProj, and then closes the window.
#Region "Imports"

Imports Microsoft.Win32
Imports System.Text
Imports System.IO
Imports System.Windows.Threading

#End Region
Partial Public Class Winnewproj
    Inherits libExtraWindow.NoBorderWindow
#Region "变量"
    ''' <summary>
    ''' Although named like an open dialog, this is a SaveFileDialog: it only chooses where the
    ''' project file will be written, with project1.ra2proj as the suggested name.
    ''' </summary>
    Dim WithEvents OpenProject As New Microsoft.Win32.SaveFileDialog() With {.Filter = "Ra2修改工程|*.Ra2Proj", .Title = "保存工程", .FileName = "project1.ra2proj"}
    Dim WithEvents Openra2 As New Microsoft.Win32.OpenFileDialog() With {.Filter = "Ra2游戏设置文件|*.ini", .Title = "ra2(md).ini"}
    Dim WithEvents Openrules As New Microsoft.Win32.OpenFileDialog() With {.Filter = "Ra2规则文件|*.ini", .Title = "rules(md).ini"}
    Dim WithEvents Openart As New Microsoft.Win32.OpenFileDialog() With {.Filter = "Ra2贴图设置文件|*.ini", .Title = "art(md).ini"}
    Dim WithEvents Openai As New Microsoft.Win32.OpenFileDialog() With {.Filter = "Ra2人工智能文件|*.ini", .Title = "ai(md).ini"}
    ''' <summary>
    ''' A Windows Forms folder browser used from WPF; hiding the new-folder button fits its need for
    ''' an existing folder that already holds the ini files.
    ''' </summary>
    Dim openra2path As New System.Windows.Forms.FolderBrowserDialog() With {.Description = "选择你的红警2路径，必须包含你要改的ini", .ShowNewFolderButton = False}
#End Region
    ''' <summary>
    ''' Pressing anywhere on Grid1 starts a window drag, the only way shown to move this borderless
    ''' window.
    ''' </summary>
    Private Sub Grid1_PreviewMouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Grid1.PreviewMouseLeftButtonDown
        Me.DragMove()
    End Sub

    Private Sub W8btn7_PreviewMouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles W8btn7.PreviewMouseLeftButtonDown
        Me.Close()
    End Sub

    Private Sub W8btnru_PreviewMouseLeftButtonUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles W8btnru.PreviewMouseLeftButtonUp
        Openrules.ShowDialog()
    End Sub

    ''' <summary>
    ''' FileOk fires only when the user confirms a file, so cancelling the dialog leaves Tru as it
    ''' was.
    ''' </summary>
    Private Sub rulespath() Handles Openrules.FileOk
        Tru.Text = Openrules.FileName
    End Sub

    Private Sub W8btnra_PreviewMouseLeftButtonUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles W8btnra.PreviewMouseLeftButtonUp
        Openra2.ShowDialog()
    End Sub

    Private Sub rapath() Handles Openra2.FileOk
        Tra.Text = Openra2.FileName
    End Sub


    Private Sub W8btnar_PreviewMouseLeftButtonUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles W8btnar.PreviewMouseLeftButtonUp
        Openart.ShowDialog()
    End Sub

    Private Sub artpath() Handles Openart.FileOk
        Tar.Text = Openart.FileName
    End Sub

    Private Sub W8btnai_PreviewMouseLeftButtonUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles W8btnai.PreviewMouseLeftButtonUp
        Openai.ShowDialog()
    End Sub

    Private Sub aipath() Handles Openai.FileOk
        Tai.Text = Openai.FileName
    End Sub

    Private Sub W8btnpr_PreviewMouseLeftButtonUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles W8btnpr.PreviewMouseLeftButtonUp
        OpenProject.ShowDialog()
    End Sub

    Private Sub prpath() Handles OpenProject.FileOk
        Tpr.Text = OpenProject.FileName
    End Sub
    

    Private Sub W8btn1_PreviewMouseLeftButtonUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles W8btn1.PreviewMouseLeftButtonUp '点击选择RA2所在的文件夹。然后所有文件选中
        ' Only files that exist are filled in; others keep their old text. For example, with
        ' chkra2 checked and a folder holding rules.ini and ra2.ini but no art.ini, Tru and Tra
        ' are set while Tar is untouched.
        If (openra2path.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
            If chkra2.IsChecked Then
                If File.Exists(openra2path.SelectedPath & "\rules.ini") Then
                    Tru.Text = openra2path.SelectedPath & "\rules.ini"
                End If
                If File.Exists(openra2path.SelectedPath & "\art.ini") Then
                    Tar.Text = openra2path.SelectedPath & "\art.ini"
                End If
                If File.Exists(openra2path.SelectedPath & "\ai.ini") Then
                    Tai.Text = openra2path.SelectedPath & "\ai.ini"
                End If
                If File.Exists(openra2path.SelectedPath & "\ra2.ini") Then
                    Tra.Text = openra2path.SelectedPath & "\ra2.ini"
                    ' A project path is proposed only when the game-settings ini is found, and it
                    ' is placed in that same folder.
                    Tpr.Text = openra2path.SelectedPath & "\project1.ra2proj"
                End If
            Else
                If File.Exists(openra2path.SelectedPath & "\rulesmd.ini") Then
                    Tru.Text = openra2path.SelectedPath & "\rulesmd.ini"
                End If
                If File.Exists(openra2path.SelectedPath & "\artmd.ini") Then
                    Tar.Text = openra2path.SelectedPath & "\artmd.ini"
                End If
                If File.Exists(openra2path.SelectedPath & "\aimd.ini") Then
                    Tai.Text = openra2path.SelectedPath & "\aimd.ini"
                End If
                If File.Exists(openra2path.SelectedPath & "\ra2md.ini") Then
                    Tra.Text = openra2path.SelectedPath & "\ra2md.ini"
                    Tpr.Text = openra2path.SelectedPath & "\project1.ra2proj"
                End If
            End If
        End If
    End Sub


    Private Sub chkra2_PreviewMouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles chkra2.PreviewMouseLeftButtonDown
        ' A preview handler runs before the click toggles the box, so copying the clicked box's
        ' old state into the other leaves the pair opposite: chkra2 False and chkyr True, a click
        ' on chkra2 sets chkyr False, then chkra2 toggles to True.
        chkyr.IsChecked = chkra2.IsChecked
    End Sub

    Private Sub chkyr_PreviewMouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles chkyr.PreviewMouseLeftButtonDown
        chkra2.IsChecked = chkyr.IsChecked
    End Sub

    Private Sub W8btnok_PreviewMouseLeftButtonUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles W8btnok.PreviewMouseLeftButtonUp
        MCOMM.DbgOut("开始新建工程", "信息")
        Try
            If Tpr.Text.Length = 0 Then MCOMM.DbgOut("无法新建工程:项目路径未选择", "错误")
            ' False overwrites any existing file; Encoding.Default writes in the system code page.
            Dim streamer As New StreamWriter(Tpr.Text, False, System.Text.Encoding.Default)
            ' Lines always come in the order ra2, rules, art, ai; an empty box still writes its
            ' key, such as "art=".
            streamer.WriteLine("ra2=" & Tra.Text)
            streamer.WriteLine("rules=" & Tru.Text)
            streamer.WriteLine("art=" & Tar.Text)
            streamer.WriteLine("ai=" & Tai.Text)
            streamer.Close()
            MCOMM.DbgOut("工程建立完毕", "信息")
            ' The writer is already closed here, so LoadProj reads a complete file.
            If chkautoload.IsChecked Then MCOMM.LoadProj(Tpr.Text)
            Me.Close()
        Catch
            MCOMM.DbgOut("无法新建工程:" & Err.Description, "错误")
        End Try
    End Sub


End Class
