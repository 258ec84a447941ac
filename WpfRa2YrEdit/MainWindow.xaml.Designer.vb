Option Explicit On

Imports Cynera.Ra2CodeAnalysis
Imports libExtraWindow


'''<summary>
'''MainWindow
'''</summary>
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MainWindow
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector


    Friend WithEvents W8btn9 As w8btn
    Friend WithEvents btnMin As w8btn
    Friend WithEvents StackPanel1 As System.Windows.Controls.StackPanel
    Friend WithEvents W8btn0 As w8btn
    Friend WithEvents W8btn1 As w8btn
    Friend WithEvents W8btn2 As w8btn
    Friend WithEvents W8btn3 As w8btn
    Friend WithEvents W8btn4 As w8btn
    Friend WithEvents W8btn5 As w8btn
    Friend WithEvents Pop1 As System.Windows.Controls.Primitives.Popup
    Friend WithEvents Popen As w8btn
    Friend WithEvents Pnew As w8btn
    Friend WithEvents Psave As w8btn
    Friend WithEvents Label1 As System.Windows.Controls.TextBlock
    Friend WithEvents RepeatButton1 As System.Windows.Controls.Primitives.RepeatButton
    Friend WithEvents W8btn8 As w8btn
    Friend WithEvents RepeatButton2 As System.Windows.Controls.Primitives.RepeatButton
    Friend WithEvents W8btn7 As w8btn
    Friend WithEvents Slider1 As System.Windows.Controls.Primitives.ScrollBar
    Friend WithEvents Grid1 As System.Windows.Controls.Grid
    Friend WithEvents Xj5checkbox1 As xj5checkbox
    Friend WithEvents Xj5checkbox2 As xj5checkbox
    Friend WithEvents Xj5checkbox3 As xj5checkbox
    Friend WithEvents W8btn6 As w8btn
    Friend WithEvents W8btn10 As w8btn
    Friend WithEvents W8btn11 As w8btn
    Friend WithEvents W8btn12 As w8btn
    Friend WithEvents W8btn13 As w8btn
    Friend WithEvents W8btn14 As w8btn
    Friend WithEvents BtnChkArt As w8btn
    Friend WithEvents Xj5checkbox4 As xj5checkbox
    Friend WithEvents Xj5checkbox5 As xj5checkbox
    Friend WithEvents CompareText As xj5checkbox
    Friend WithEvents T1 As System.Windows.Controls.Grid
    Friend WithEvents TRu As System.Windows.Controls.TextBox
    Friend WithEvents Tar As System.Windows.Controls.TextBox
    Friend WithEvents Tai As System.Windows.Controls.TextBox
    Friend WithEvents Tra As System.Windows.Controls.TextBox
    Friend WithEvents AutoCompSel As System.Windows.Controls.ListBox
    Friend WithEvents AutoCompSelRa As System.Windows.Controls.ListBox
    Friend WithEvents AutoCompSelAI As System.Windows.Controls.ListBox
    Friend WithEvents AutoCompSelAr As System.Windows.Controls.ListBox
    Friend WithEvents ErrorView As System.Windows.Controls.ListView
    Friend WithEvents LstInstant As System.Windows.Controls.ListBox

    Private _contentLoaded As Boolean
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As System.Uri = New System.Uri("/WpfRa2YrEdit;component/mainwindow.xaml", System.UriKind.Relative)
        Call System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend Overloads Function _
        _CreateDelegate(ByVal delegateType As System.Type, ByVal handler As String) As System.Delegate
        Return System.Delegate.CreateDelegate(delegateType, Me, handler)
    End Function

    '''<summary>
    '''Connect
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.W8btn9 = CType(target, w8btn)
            Return
        End If
        If (connectionId = 2) Then
            Me.btnMin = CType(target, w8btn)
            Return
        End If
        If (connectionId = 3) Then
            Me.StackPanel1 = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If (connectionId = 4) Then
            Me.W8btn0 = CType(target, w8btn)
            Return
        End If
        If (connectionId = 5) Then
            Me.W8btn1 = CType(target, w8btn)
            Return
        End If
        If (connectionId = 6) Then
            Me.W8btn2 = CType(target, w8btn)
            Return
        End If
        If (connectionId = 7) Then
            Me.W8btn3 = CType(target, w8btn)
            Return
        End If
        If (connectionId = 8) Then
            Me.W8btn4 = CType(target, w8btn)
            Return
        End If
        If (connectionId = 9) Then
            Me.W8btn5 = CType(target, w8btn)
            Return
        End If
        If (connectionId = 10) Then
            Me.Pop1 = CType(target, System.Windows.Controls.Primitives.Popup)
            Return
        End If
        If (connectionId = 11) Then
            Me.Popen = CType(target, w8btn)
            Return
        End If
        If (connectionId = 12) Then
            Me.Pnew = CType(target, w8btn)
            Return
        End If
        If (connectionId = 13) Then
            Me.Psave = CType(target, w8btn)
            Return
        End If
        If (connectionId = 14) Then
            Me.Label1 = CType(target, System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 15) Then
            Me.RepeatButton1 = CType(target, System.Windows.Controls.Primitives.RepeatButton)
            Return
        End If
        If (connectionId = 16) Then
            Me.W8btn8 = CType(target, w8btn)
            Return
        End If
        If (connectionId = 17) Then
            Me.RepeatButton2 = CType(target, System.Windows.Controls.Primitives.RepeatButton)
            Return
        End If
        If (connectionId = 18) Then
            Me.W8btn7 = CType(target, w8btn)
            Return
        End If
        If (connectionId = 19) Then
            Me.Slider1 = CType(target, System.Windows.Controls.Primitives.ScrollBar)
            Return
        End If
        If (connectionId = 20) Then
            Me.Grid1 = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 21) Then
            Me.Xj5checkbox1 = CType(target, xj5checkbox)
            Return
        End If
        If (connectionId = 22) Then
            Me.Xj5checkbox2 = CType(target, xj5checkbox)
            Return
        End If
        If (connectionId = 23) Then
            Me.Xj5checkbox3 = CType(target, xj5checkbox)
            Return
        End If
        If (connectionId = 24) Then
            Me.W8btn6 = CType(target, w8btn)
            Return
        End If
        If (connectionId = 25) Then
            Me.W8btn10 = CType(target, w8btn)
            Return
        End If
        If (connectionId = 26) Then
            Me.W8btn11 = CType(target, w8btn)
            Return
        End If
        If (connectionId = 27) Then
            Me.W8btn12 = CType(target, w8btn)
            Return
        End If
        If (connectionId = 28) Then
            Me.W8btn13 = CType(target, w8btn)
            Return
        End If
        If (connectionId = 29) Then
            Me.W8btn14 = CType(target, w8btn)
            Return
        End If
        If (connectionId = 30) Then
            Me.BtnChkArt = CType(target, w8btn)
            Return
        End If
        If (connectionId = 31) Then
            Me.Xj5checkbox4 = CType(target, xj5checkbox)
            Return
        End If
        If (connectionId = 32) Then
            Me.Xj5checkbox5 = CType(target, xj5checkbox)
            Return
        End If
        If (connectionId = 33) Then
            Me.CompareText = CType(target, xj5checkbox)
            Return
        End If
        If (connectionId = 34) Then
            Me.T1 = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 35) Then
            Me.TRu = CType(target, System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 36) Then
            Me.Tar = CType(target, System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 37) Then
            Me.Tai = CType(target, System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 38) Then
            Me.Tra = CType(target, System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 39) Then
            Me.AutoCompSel = CType(target, System.Windows.Controls.ListBox)
            Return
        End If
        If (connectionId = 40) Then
            Me.AutoCompSelRa = CType(target, System.Windows.Controls.ListBox)
            Return
        End If
        If (connectionId = 41) Then
            Me.AutoCompSelAI = CType(target, System.Windows.Controls.ListBox)
            Return
        End If
        If (connectionId = 42) Then
            Me.AutoCompSelAr = CType(target, System.Windows.Controls.ListBox)
            Return
        End If
        If (connectionId = 43) Then
            Me.ErrorView = CType(target, System.Windows.Controls.ListView)
            Return
        End If
        If (connectionId = 44) Then
            Me.LstInstant = CType(target, System.Windows.Controls.ListBox)
            Return
        End If
        Me._contentLoaded = True
    End Sub

End Class
