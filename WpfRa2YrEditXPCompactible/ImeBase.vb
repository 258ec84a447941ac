''' <summary>
''' 自动完成：从分析结果取节名和键名，列出以正在输入的词开头的词，选中后替换输入的部分。
''' </summary>
Public MustInherit Class ImeBase
    Private ReadOnly Provider As IHelpProvider
    Private ReadOnly Help As Func(Of String, Task(Of String))
    ''' <summary>
    ''' Reload replaces the list as a whole and never edits it in place.
    ''' </summary>
    Private Words As New List(Of String)

    ''' <summary>
    ''' provider为Nothing时只用help取帮助。
    ''' </summary>
    Protected Sub New(provider As IHelpProvider, help As Func(Of String, Task(Of String)))
        Me.Provider = provider
        Me.Help = help
    End Sub

    Protected MustOverride Sub SelectAndSetText(Start As Integer, Length As Integer, Text As String)
    Public MustOverride Property ListVisible As Boolean
    Protected MustOverride ReadOnly Property SelectPosition As Integer
    Protected MustOverride Property TextInBox As String
    Public MustOverride Property ImeListBinding As IEnumerable

    ''' <summary>
    ''' 返回前已重建词表，返回的任务已完成。
    ''' </summary>
    Public Function Reload(analizer As INIAnalizer) As Task
        If analizer Is Nothing Then
            Words = New List(Of String)
        Else
            ' Section names come first, then every key of every section. Distinct uses the default
            ' case-sensitive comparison, so "Cost" and "cost" both stay.
            Words = analizer.Values.Keys.Concat(analizer.Values.Values.SelectMany(Function(s) s.Keys)).Distinct.ToList
        End If
        Return Task.FromResult(True)
    End Function

    ''' <summary>
    ''' 光标前由键名字符组成的词。
    ''' </summary>
    Private Function TypedWord() As String
        ' The caret is the end of the word. For "Speed=Str" with the caret at 9, the scan stops
        ' after "=" and gives "Str".
        Dim text = TextInBox
        Dim s = SelectPosition
        While s > 0 AndAlso IsKeyChar(text(s - 1))
            s -= 1
        End While
        Return text.Substring(s, SelectPosition - s)
    End Function

    Public Sub ViewList()
        Dim typed = TypedWord()
        ' Only words strictly longer than the typed text are offered, matched at the start without
        ' case. A word already typed in full drops out, and with nothing typed the list is empty
        ' and hidden.
        Dim items = Words.Where(Function(w) typed.Length > 0 AndAlso w.Length > typed.Length AndAlso w.StartsWith(typed, StringComparison.OrdinalIgnoreCase)).Select(Function(w) New ImeItem(w)).ToList
        ImeListBinding = items
        ListVisible = items.Count > 0
    End Sub

    ''' <summary>
    ''' 用选中的词替换输入的部分，并隐藏列表。
    ''' </summary>
    Protected Sub Pick(item As ImeItem)
        Dim typed = TypedWord()
        ' Only the typed prefix is replaced, so "Str" before the caret becomes "Strength" and the
        ' rest of the line stays.
        SelectAndSetText(SelectPosition - typed.Length, typed.Length, item.Word)
        ListVisible = False
    End Sub

    ''' <summary>
    ''' provider有帮助时用它，否则用help的任务；还没开始的任务在当前(界面)线程的上下文中开始。
    ''' </summary>
    Protected Function HelpFor(word As String) As Task(Of String)
        Dim text = If(Provider Is Nothing, Nothing, Provider.GetHelpText(word))
        ' Empty provider text counts as no help, so the help delegate is asked instead.
        If Not String.IsNullOrEmpty(text) Then Return Task.FromResult(text)
        Dim tsk = Help(word)
        ' A cold task, such as those MainWindow's delegates build with New Task, is started here;
        ' a task that is running or finished is returned as it is.
        If tsk.Status = TaskStatus.Created Then tsk.Start(TaskScheduler.FromCurrentSynchronizationContext)
        Return tsk
    End Function
End Class
