Imports System.Text.RegularExpressions

''' <summary>
''' 给用法文本着色：类型关键字、次要关键字(IEnumerable、ClassID、Percentage)和注释(从'或;到行尾)。
''' 子类把颜色加到自己的控件上。
''' </summary>
Public MustInherit Class CodeColorBase(Of T)
    ''' <summary>
    ''' Each entry is a regular expression. The lookaround forms match a type name only between
    ''' "&lt;" and "&gt;", as in IEnumerable&lt;string&gt;.
    ''' </summary>
    Private Shared ReadOnly KW As String() = {"Of String", "As String", "string ", "(?<=<)string(?=>)", "Of Integer", "As Integer", "int ", "(?<=<)int(?=>)", "Of Single", "As Single", "float ", "(?<=<)float(?=>)", "As Boolean", "bool ", "Dim ", " As "}
    Private Shared ReadOnly SecKW As String() = {"IEnumerable(?=\()", "IEnumerable(?=<)", "ClassID ", "Percentage ", " ClassID", " Percentage"}

    Protected MustOverride Sub ClearEffects()
    Protected MustOverride Sub SetColor(Color As T, Index As Integer, Length As Integer)

    Protected Sub ColorInternal(text As String, keyword As T, secondary As T, comment As T)
        ' Earlier colouring is removed first, so repeated calls don't stack effects.
        ClearEffects()
        ' The passes run keywords, then secondary keywords, then comments, so a comment's colour
        ' is applied last, after any keyword matched inside it.
        For Each p In {Tuple.Create(KW, keyword), Tuple.Create(SecKW, secondary), Tuple.Create({"[';][^\r\n]*"}, comment)}
            For Each pattern In p.Item1
                For Each m As Match In Regex.Matches(text, pattern)
                    SetColor(p.Item2, m.Index, m.Length)
                Next
            Next
        Next
    End Sub
End Class
