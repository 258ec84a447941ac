''' <summary>
''' 按游戏读取INI的方式分析文本：从第一个“;”起是注释；[Name]开始一个节，重复的节并入第一个；
''' key=value在第一个“=”处分开，两边去掉空格；重复的键保留最后的值。
''' </summary>
Public Class INIAnalizer
    ''' <summary>
    ''' 节、键、(值, 从1开始的行号)，按文件中的顺序。
    ''' </summary>
    Public ReadOnly Values As Dictionary(Of String, Dictionary(Of String, Tuple(Of String, Integer)))
    ''' <summary>
    ''' The lines are kept so Info can quote the raw line, comment included, in each message.
    ''' </summary>
    Private ReadOnly Lines As String()
    ''' <summary>
    ''' Protected so subclasses compare names with the same case rule as Values.
    ''' </summary>
    Protected ReadOnly Comparer As StringComparer
    ''' <summary>
    ''' Faults and warnings are filled once in the constructor; Check copies them into each result,
    ''' so repeated calls report the same parse findings.
    ''' </summary>
    Private ReadOnly Faults As New List(Of INIAnalizeInfo)
    Private ReadOnly Warnings As New List(Of INIAnalizeInfo)

    Public Sub New(text As String, compareText As Boolean)
        Comparer = If(compareText, StringComparer.OrdinalIgnoreCase, StringComparer.Ordinal)
        Values = New Dictionary(Of String, Dictionary(Of String, Tuple(Of String, Integer)))(Comparer)
        ' When two separators could match at the same place, String.Split uses the earlier one in
        ' the array, so a CRLF counts as one break and i + 1 stays the editor's line number.
        Lines = text.Split({vbCrLf, vbLf, vbCr}, StringSplitOptions.None)
        ' sec stays Nothing until the first valid header, which makes key lines before it faults.
        Dim sec As String = Nothing
        For i = 0 To Lines.Length - 1
            Dim ln = Lines(i)
            ' The comment is cut before trimming, so "Speed=5 ; fast" leaves "Speed=5".
            If ln.Contains(";") Then ln = ln.Substring(0, ln.IndexOf(";"))
            ln = ln.Trim
            If ln.Length = 0 Then Continue For
            If ln.StartsWith("[") Then
                ' A header without "]" is skipped and sec keeps the previous section, so the keys
                ' after it still land there.
                If Not ln.Contains("]") Then
                    Faults.Add(Info(i, "节名缺少]", sec))
                    Continue For
                End If
                ' Text after "]" is ignored: "[Tank] x" gives section "Tank".
                sec = ln.Substring(1, ln.IndexOf("]") - 1).Trim
                If Values.ContainsKey(sec) Then
                    ' A repeated header isn't added again, but sec now names the existing entry,
                    ' so its keys merge into the first.
                    Warnings.Add(Info(i, "重复的节", sec))
                Else
                    Values.Add(sec, New Dictionary(Of String, Tuple(Of String, Integer))(Comparer))
                End If
            ElseIf Not ln.Contains("=") Then
                Faults.Add(Info(i, "无法识别的行", sec))
            ElseIf sec Is Nothing Then
                Faults.Add(Info(i, "键值不在任何节中", sec))
            Else
                Dim key = ln.Substring(0, ln.IndexOf("=")).Trim
                If Values(sec).ContainsKey(key) Then Warnings.Add(Info(i, "节中有重复的键:" & key, sec))
                ' The assignment overwrites, so a duplicate key keeps its last value and line. The
                ' value is everything after the first "=": "A=B=C" gives key "A" and value "B=C".
                Values(sec)(key) = Tuple.Create(ln.Substring(ln.IndexOf("=") + 1).Trim, i + 1)
            End If
        Next
    End Sub

    ''' <summary>
    ''' 第index行(从0开始)的信息。
    ''' </summary>
    Protected Function Info(index As Integer, desc As String, section As String) As INIAnalizeInfo
        Return New INIAnalizeInfo(index + 1, desc, Lines(index), section)
    End Function

    ''' <summary>
    ''' 列表节(如[InfantryTypes])中注册的ID，各带其所在的行号。没有该节时为空。
    ''' </summary>
    Friend Function ListedIDs(ParamArray lists As String()) As IEnumerable(Of Tuple(Of String, Integer))
        ' Only the values are returned, so the list section's own left-hand keys, such as "0", are
        ' dropped.
        Return lists.Where(Function(l) Values.ContainsKey(l)).SelectMany(Function(l) Values(l).Values)
    End Function

    ''' <summary>
    ''' 列表节中注册的每个ID都要有自己的节。
    ''' </summary>
    Protected Sub CheckListed(result As INIAnalizeResult, ParamArray lists As String())
        For Each l In lists.Where(Function(s) Values.ContainsKey(s))
            For Each id In Values(l).Values.Where(Function(v) Not Values.ContainsKey(v.Item1))
                ' id.Item2 is the 1-based line, so minus 1 gives Info the 0-based index it takes.
                result.Fault.Add(Info(id.Item2 - 1, "注册的ID没有对应的节:" & id.Item1, l))
            Next
        Next
    End Sub

    Public Overridable Function Check() As INIAnalizeResult
        Dim result As New INIAnalizeResult
        result.Fault.AddRange(Faults)
        result.Warning.AddRange(Warnings)
        Return result
    End Function
End Class
