' Builds a project file that points at four game ini files. Each browse button opens its own file
' dialog, and that dialog's FileOk handler copies the chosen path into the matching text box. The
' folder button can instead fill several boxes at once from standard file names. The confirm
' button reads the text boxes, writes them as key=value lines into the project path, can load the
' new project, and closes the window.
Imports Microsoft.Win32
Imports System.IO
Imports System.Windows.Input
Partial Public Class Winnewproj
    Inherits libExtraWindow.NoBorderWindow
    ''' <summary>
    ''' This save dialog picks the project file that the confirm button writes. Its FileOk handler
    ''' puts the chosen path in Tpr.
    ''' </summary>
    Private WithEvents OpenProject As New SaveFileDialog With {
        .Filter = "Ra2修改工程|*.Ra2Proj",
        .Title = "保存工程",
        .FileName = "project1.ra2proj"
    }
    Private WithEvents Openra2 As New OpenFileDialog With {
        .Filter = "Ra2游戏设置文件|*.ini",
        .Title = "ra2(md).ini"
    }
    Private WithEvents Openrules As New OpenFileDialog With {
        .Filter = "Ra2规则文件|*.ini",
        .Title = "rules(md).ini"
    }
    Private WithEvents Openart As New OpenFileDialog With {
        .Filter = "Ra2贴图设置文件|*.ini",
        .Title = "art(md).ini"
    }
    Private WithEvents Openai As New OpenFileDialog With {
        .Filter = "Ra2人工智能文件|*.ini",
        .Title = "ai(md).ini"
    }
    ''' <summary>
    ''' This dialog is not declared WithEvents, so its result is checked directly after ShowDialog
    ''' in the folder handler.
    ''' </summary>
    Dim openra2path As New Windows.Forms.FolderBrowserDialog With {
        .Description = "选择你的红警2路径，必须包含你要改的ini",
        .ShowNewFolderButton = False
    }
    ''' <summary>
    ''' The window has no border of its own, so dragging this grid moves the window. DragMove needs
    ''' the left button to be held, which is why it runs on button down.
    ''' </summary>
    Private Sub Grid1_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles Grid1.PreviewMouseLeftButtonDown
        DragMove()
    End Sub
    Private Sub W8btn7_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles W8btn7.PreviewMouseLeftButtonDown
        Close()
    End Sub
    Private Sub W8btnru_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles W8btnru.PreviewMouseLeftButtonUp
        Openrules.ShowDialog()
    End Sub
    ''' <summary>
    ''' FileOk only fires when a file is confirmed, so cancelling the dialog leaves the text box as
    ''' it was.
    ''' </summary>
    Private Sub rulespath() Handles Openrules.FileOk
        Tru.Text = Openrules.FileName
    End Sub
    Private Sub W8btnra_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles W8btnra.PreviewMouseLeftButtonUp
        Openra2.ShowDialog()
    End Sub
    Private Sub rapath() Handles Openra2.FileOk
        Tra.Text = Openra2.FileName
    End Sub
    Private Sub W8btnar_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles W8btnar.PreviewMouseLeftButtonUp
        Openart.ShowDialog()
    End Sub
    Private Sub artpath() Handles Openart.FileOk
        Tar.Text = Openart.FileName
    End Sub
    Private Sub W8btnai_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles W8btnai.PreviewMouseLeftButtonUp
        Openai.ShowDialog()
    End Sub
    Private Sub aipath() Handles Openai.FileOk
        Tai.Text = Openai.FileName
    End Sub
    Private Sub W8btnpr_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles W8btnpr.PreviewMouseLeftButtonUp
        OpenProject.ShowDialog()
    End Sub
    Private Sub prpath() Handles OpenProject.FileOk
        Tpr.Text = OpenProject.FileName
    End Sub
    Private Sub W8btn1_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles W8btn1.PreviewMouseLeftButtonUp
        ' Cancelling the folder dialog returns and leaves every box unchanged.
        If openra2path.ShowDialog <> Windows.Forms.DialogResult.OK Then Return
        ' When chkra2 is checked, plain file names are looked for; otherwise the md-suffixed names
        ' are used. Each box is set only if its file exists, so missing files keep the old text.
        ' Tpr is set only when the settings ini is found. For example, a folder C:\Game holding
        ' ra2md.ini sets Tpr to C:\Game\project1.ra2proj.
        If chkra2.IsChecked Then
            If File.Exists(openra2path.SelectedPath & "\rules.ini") Then Tru.Text = openra2path.SelectedPath & "\rules.ini"
            If File.Exists(openra2path.SelectedPath & "\art.ini") Then Tar.Text = openra2path.SelectedPath & "\art.ini"
            If File.Exists(openra2path.SelectedPath & "\ai.ini") Then Tai.Text = openra2path.SelectedPath & "\ai.ini"
            If File.Exists(openra2path.SelectedPath & "\ra2.ini") Then
                Tra.Text = openra2path.SelectedPath & "\ra2.ini"
                Tpr.Text = openra2path.SelectedPath & "\project1.ra2proj"
            End If
        Else
            If File.Exists(openra2path.SelectedPath & "\rulesmd.ini") Then Tru.Text = openra2path.SelectedPath & "\rulesmd.ini"
            If File.Exists(openra2path.SelectedPath & "\artmd.ini") Then Tar.Text = openra2path.SelectedPath & "\artmd.ini"
            If File.Exists(openra2path.SelectedPath & "\aimd.ini") Then Tai.Text = openra2path.SelectedPath & "\aimd.ini"
            If File.Exists(openra2path.SelectedPath & "\ra2md.ini") Then
                Tra.Text = openra2path.SelectedPath & "\ra2md.ini"
                Tpr.Text = openra2path.SelectedPath & "\project1.ra2proj"
            End If
        End If

    End Sub
    ''' <summary>
    ''' This handler and the one for chkyr each copy one box's IsChecked onto the other when
    ''' pressed.
    ''' </summary>
    Private Sub chkra2_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles chkra2.PreviewMouseLeftButtonDown
        chkyr.IsChecked = chkra2.IsChecked
    End Sub
    Private Sub chkyr_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles chkyr.PreviewMouseLeftButtonDown
        chkra2.IsChecked = chkyr.IsChecked
    End Sub
    Private Sub W8btnok_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles W8btnok.PreviewMouseLeftButtonUp
        DbgOut("开始新建工程", "信息")
        Try
            ' An empty project path stops here, before any file is opened.
            If Not Tpr.Text.Length > 0 Then
                DbgOut("无法新建工程:项目路径未选择", "错误")
                Return
            End If
            ' False overwrites any existing file. Encoding.Default is the system's ANSI code page.
            Dim streamer As New StreamWriter(Tpr.Text, False, Text.Encoding.Default)
            ' Each line is key=path, such as ra2=C:\Game\ra2md.ini. An empty box still writes its
            ' key with nothing after the equals sign.
            streamer.WriteLine("ra2=" & Tra.Text)
            streamer.WriteLine("rules=" & Tru.Text)
            streamer.WriteLine("art=" & Tar.Text)
            streamer.WriteLine("ai=" & Tai.Text)
            streamer.Close()
            DbgOut("工程建立完毕", "信息")
            ' The writer is already closed at this point, so LoadProj reads the finished file.
            If chkautoload.IsChecked Then LoadProj(Tpr.Text)
            Close()
        Catch
            DbgOut("无法新建工程:" & Err.Description, "错误")
        End Try
    End Sub
End Class
