Imports System.Globalization

''' <summary>
''' 帮助文本与用法的共同部分：按表查找，或从分析结果推测用法。类型名与帮助表中的相同。
''' </summary>
Public Class HelpDataProvider

    ''' <summary>
    ''' 按原样的键查两张表。没有帮助时返回String.Empty；类型已知时在vbCrLf后加上以“用法”开头的部分。
    ''' </summary>
    Protected Function GetHelpTextWithUsage(code As String, help As Dictionary(Of String, String), types As Dictionary(Of String, String)) As String
        Dim text As String = Nothing
        ' A Nothing code and a code missing from help both give String.Empty before types is
        ' consulted.
        If code Is Nothing OrElse Not help.TryGetValue(code, text) Then Return String.Empty
        Dim tp As String = Nothing
        ' For code "Speed" typed "Integer", the help text is followed by "用法:" and then "Dim Speed
        ' As Integer", each on its own line.
        If types.TryGetValue(code, tp) Then text &= vbCrLf & "用法:" & vbCrLf & "Dim " & code & " As " & tp
        Return text
    End Function

    ''' <summary>
    ''' 从分析结果推测用法：节给出其每个键一行，键给出一行，其他为String.Empty。
    ''' </summary>
    Public Function DeepAnalizeFormatUsage(code As String, name As String, analizer As INIAnalizer, compareText As Boolean) As String
        If analizer Is Nothing Then Return String.Empty
        ' compareText sets the case rule for section names, key names and the section test on
        ' values alike.
        Dim cmp = If(compareText, StringComparer.OrdinalIgnoreCase, StringComparer.Ordinal)
        ' Every value of each key name, over all sections, and the section names, gathered once.
        Dim valuesOf = analizer.Values.Values.SelectMany(Function(s) s).ToLookup(Function(kv) kv.Key, Function(kv) kv.Value.Item1, cmp)
        Dim sections As New HashSet(Of String)(analizer.Values.Keys, cmp)
        ' A section match wins over a key of the same name. When no section matches,
        ' FirstOrDefault gives a pair whose Value is Nothing.
        Dim sec = analizer.Values.FirstOrDefault(Function(s) cmp.Equals(s.Key, code))
        If sec.Value IsNot Nothing Then
            ' Each key of the section is typed from its values in every section, not only this
            ' one.
            Return String.Join(vbCrLf, sec.Value.Keys.Select(Function(k) "Dim " & k & " As " & GuessType(valuesOf(k), sections)))
        End If
        ' Indexing a lookup with an unknown key gives an empty sequence, so Contains is what
        ' separates an unknown code from a key whose values are all empty, which gives "String".
        If Not valuesOf.Contains(code) Then Return String.Empty
        Return "Dim " & name & " As " & GuessType(valuesOf(code), sections)
    End Function

    Private Shared Function GuessType(values As IEnumerable(Of String), sections As HashSet(Of String)) As String
        ' Empty values are dropped so that a blank entry doesn't block a type.
        Dim vs = values.Where(Function(v) v.Length > 0).ToList
        ' One comma in any value makes the whole key a list; the items are trimmed and typed
        ' recursively. For "1, 2" and "3" the items are 1, 2, 3, giving IEnumerable(Of Integer).
        If vs.Any(Function(v) v.Contains(",")) Then
            Return "IEnumerable(Of " & GuessType(vs.SelectMany(Function(v) v.Split(","c).Select(Function(i) i.Trim)), sections) & ")"
        End If
        If vs.Count = 0 Then Return "String"
        ' The checks go from narrowest to widest: "1" is Integer before Single, "1.5" only Single,
        ' "50%" Percentage, and "yes"/"no" are Boolean before any section test.
        If vs.All(Function(v) {"yes", "no", "true", "false"}.Contains(v.ToLowerInvariant)) Then Return "Boolean"
        If vs.All(Function(v) Integer.TryParse(v, NumberStyles.Integer, CultureInfo.InvariantCulture, Nothing)) Then Return "Integer"
        If vs.All(Function(v) Single.TryParse(v, NumberStyles.Float, CultureInfo.InvariantCulture, Nothing)) Then Return "Single"
        If vs.All(Function(v) v.EndsWith("%")) Then Return "Percentage"
        ' ClassID when every value names a section of the same text.
        If vs.All(Function(v) sections.Contains(v)) Then Return "ClassID"
        Return "String"
    End Function
End Class
