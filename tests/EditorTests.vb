Imports System.IO
Imports System.Threading

Public Class EditorTests

    ''' <summary>
    ''' ImeBase driven through a text held in memory instead of a TextBox and a ListBox.
    ''' </summary>
    Private Class TextIme
        Inherits ImeBase
        Public Text As String
        Public Position As Integer

        Public Sub New(provider As IHelpProvider, help As Func(Of String, Task(Of String)))
            MyBase.New(provider, help)
        End Sub

        Protected Overrides Sub SelectAndSetText(Start As Integer, Length As Integer, Text As String)
            ' Replaces the range and leaves the caret just after the inserted text, as a text box
            ' would after a replacement.
            Me.Text = Me.Text.Remove(Start, Length).Insert(Start, Text)
            Position = Start + Text.Length
        End Sub
        Public Overrides Property ListVisible As Boolean
        Protected Overrides ReadOnly Property SelectPosition As Integer
            Get
                Return Position
            End Get
        End Property
        Protected Overrides Property TextInBox As String
            Get
                Return Text
            End Get
            Set(value As String)
                Text = value
            End Set
        End Property
        Public Overrides Property ImeListBinding As IEnumerable

        Public Function Words() As String()
            Return ImeListBinding.Cast(Of ImeItem).Select(Function(i) i.Word).ToArray
        End Function
        Public Sub PickWord(word As String)
            Pick(ImeListBinding.Cast(Of ImeItem).Single(Function(i) i.Word = word))
        End Sub
        Public Function Help(word As String) As Task(Of String)
            Return HelpFor(word)
        End Function
    End Class

    <Fact>
    Public Sub Completion_ListsLongerWordsForTheTypedPrefixAndReplacesIt()
        ' The text is 9 characters long (4 + 2 + 3), so the caret is at the end of "str".
        Dim ime As New TextIme(Nothing, Nothing) With {.Text = "[E1]" & vbCrLf & "str", .Position = 9}
        ime.Reload(New INIAnalizer("[E1]" & vbCrLf & "Strength=1" & vbCrLf & "[STR]" & vbCrLf & "Str=2" & vbCrLf & "Speed=3", False)).Wait()
        ime.ViewList()
        Assert.True(ime.ListVisible)
        ' Only Strength is offered: Str and the section name STR are no longer than the typed
        ' prefix, and Speed does not start with it.
        Assert.Equal({"Strength"}, ime.Words)
        ime.PickWord("Strength")
        Assert.Equal("[E1]" & vbCrLf & "Strength", ime.Text)
        Assert.False(ime.ListVisible)
        ime.Text &= "="
        ime.Position = ime.Text.Length
        ime.ViewList()
        ' After '=' the caret is in a value, so no list is expected.
        Assert.False(ime.ListVisible)
        ime.Reload(Nothing).Wait()
        ime.Text = "S"
        ime.Position = 1
        ime.ViewList()
        ' With no analysis loaded, no words are offered even for a matching prefix.
        Assert.False(ime.ListVisible)
    End Sub

    <Fact>
    Public Sub Help_ComesFromTheProviderElseFromAHelpTaskNotYetStarted()
        ' A plain context posts continuations to the thread pool, so they can run while the test
        ' blocks on Result.
        SynchronizationContext.SetSynchronizationContext(New SynchronizationContext)
        ' The delegate returns an unstarted task, so Result for Speed completes only if HelpFor
        ' starts it.
        Dim ime As New TextIme(New AIHelpProvider, Function(s) New Task(Of String)(Function() "guessed " & s))
        Assert.EndsWith("Dim Script As ClassID", ime.Help("Script").Result)
        Assert.Equal("guessed Speed", ime.Help("Speed").Result)
    End Sub

    ''' <summary>
    ''' CodeColorBase driven through a list of ranges instead of a TextBlock's effects.
    ''' </summary>
    Private Class RangeColor
        Inherits CodeColorBase(Of String)
        Public Ranges As New List(Of Tuple(Of String, String))
        Private Text As String

        Public Sub Color(text As String)
            ' Stored before colouring, as SetColor needs it to cut out each range's text.
            Me.Text = text
            ColorInternal(text, "keyword", "secondary", "comment")
        End Sub
        Protected Overrides Sub ClearEffects()
            Ranges.Clear()
        End Sub
        Protected Overrides Sub SetColor(Color As String, Index As Integer, Length As Integer)
            Ranges.Add(Tuple.Create(Color, Text.Substring(Index, Length)))
        End Sub
    End Class

    <Fact>
    Public Sub Colouring_MarksTypesSecondaryNamesAndComments()
        Dim cc As New RangeColor
        ' Colouring a second text must leave no range from "old", so ClearEffects has to run
        ' first.
        cc.Color("old")
        cc.Color("Dim W As IEnumerable(Of Integer) ; list" & vbCrLf & "Dim P As Percentage")
        ' Sorted ordinally because ranges may be reported in any order; keyword ranges keep their
        ' spaces, and Percentage keeps the space before it.
        Assert.Equal({"comment:; list", "keyword: As ", "keyword: As ", "keyword:Dim ", "keyword:Dim ", "keyword:Of Integer", "secondary: Percentage", "secondary:IEnumerable"},
                     cc.Ranges.Select(Function(r) r.Item1 & ":" & r.Item2).OrderBy(Function(r) r, StringComparer.Ordinal).ToArray)
    End Sub

    <Fact>
    Public Sub CodeBlock_ActiveUnlessCreatedInactive()
        Assert.False(New WpfRa2YrEdit.CodeBlock("x", 0).NotActive)
        Assert.True(New WpfRa2YrEdit.CodeBlock("x", 0, False).NotActive)
    End Sub

    <Fact>
    Public Sub ProjectFiles_WrittenAndReadBackInTheGivenCodePage()
        ' GetTempFileName creates the file, and Finally deletes it even when an assertion fails.
        Dim path = IO.Path.GetTempFileName
        Try
            ' 65001 is UTF-8, so Ä must survive; each project reads back what the other wrote.
            WpfRa2YrEditXPCompactible.Clsini.WriteAllText("[Ä]" & vbCrLf & "x=1", path, 65001)
            Assert.Equal("[Ä]" & vbCrLf & "x=1", WpfRa2YrEdit.Clsini.ReadAllText(path, 65001))
            WpfRa2YrEdit.Clsini.WriteAllText("y=2", path, 1252)
            Assert.Equal("y=2", WpfRa2YrEditXPCompactible.Clsini.ReadAllText(path, 1252))
        Finally
            File.Delete(path)
        End Try
    End Sub
End Class
