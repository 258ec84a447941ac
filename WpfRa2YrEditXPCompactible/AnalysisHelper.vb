Imports System.Runtime.CompilerServices

''' <summary>
''' 文本中取词与判断注释。
''' </summary>
Public Module AnalysisHelper

    ''' <summary>
    ''' 键名中的字符：字母、数字、“_”和“.”。
    ''' </summary>
    Friend Function IsKeyChar(c As Char) As Boolean
        ' Char.IsLetterOrDigit accepts any Unicode letter or digit, so CJK characters also count
        ' as key characters here.
        Return Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "."c
    End Function

    ''' <summary>
    ''' index处字符所在的词，没有时为""。
    ''' </summary>
    <Extension>
    Public Function SelectWord(text As String, index As Integer) As String
        If index < 0 OrElse index >= text.Length OrElse Not IsKeyChar(text(index)) Then Return ""
        ' s and e both start on the key character at index and widen outward, so the word is
        ' text(s..e) inclusive; for "a=Foo_1;" with index 3, s stops at 2 after "=" and e at 6,
        ' giving "Foo_1".
        Dim s = index, e = index
        While s > 0 AndAlso IsKeyChar(text(s - 1))
            s -= 1
        End While
        While e < text.Length - 1 AndAlso IsKeyChar(text(e + 1))
            e += 1
        End While
        Return text.Substring(s, e - s + 1)
    End Function

    ''' <summary>
    ''' index之前、同一行上有“;”时为True。
    ''' </summary>
    <Extension>
    Public Function IsComment(text As String, index As Integer) As Boolean
        ' start is the first index of index's line: one past the last CR or LF before index, or 0
        ' when LastIndexOfAny finds none and returns -1. Only text before index is searched, so a
        ' ";" after index doesn't count, and index 0 always gives False.
        Dim start = If(index > 0, text.LastIndexOfAny({ChrW(13), ChrW(10)}, index - 1) + 1, 0)
        Return text.IndexOf(";"c, start, index - start) >= 0
    End Function
End Module
