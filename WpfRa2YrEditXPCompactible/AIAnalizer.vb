''' <summary>
''' 检查ai：TaskForces、ScriptTypes和TeamTypes中注册的ID都要有节；TeamType的Script=和TaskForce=
''' 要指向注册的ScriptType和TaskForce；有rules分析时，TaskForce中的单位要在rules中注册。
''' </summary>
Public Class AIAnalizer
    Inherits INIAnalizer

    ''' <summary>
    ''' Rules may be Nothing, and then the unit check below is skipped entirely.
    ''' </summary>
    Private ReadOnly Rules As RulesAnalizer

    Public Sub New(text As String, rules As RulesAnalizer, compareText As Boolean)
        MyBase.New(text, compareText)
        Me.Rules = rules
    End Sub

    Public Overrides Function Check() As INIAnalizeResult
        Dim own As New INIAnalizeResult
        CheckListed(own, "TaskForces", "ScriptTypes", "TeamTypes")
        Dim scripts As New HashSet(Of String)(ListedIDs("ScriptTypes").Select(Function(v) v.Item1), Comparer)
        Dim taskForces As New HashSet(Of String)(ListedIDs("TaskForces").Select(Function(v) v.Item1), Comparer)
        ' Teams listed without a section are skipped, so the Values(team.Item1) lookup below
        ' always finds one.
        For Each team In ListedIDs("TeamTypes").Where(Function(v) Values.ContainsKey(v.Item1))
            ' Pairs each team key with the registered IDs its value must be in.
            For Each ref In {Tuple.Create("Script", scripts), Tuple.Create("TaskForce", taskForces)}
                Dim v As Tuple(Of String, Integer) = Nothing
                If Values(team.Item1).TryGetValue(ref.Item1, v) AndAlso Not ref.Item2.Contains(v.Item1) Then
                    ' The fault is placed at the stored line number less one.
                    own.Fault.Add(Info(v.Item2 - 1, ref.Item1 & "未注册:" & v.Item1, team.Item1))
                End If
            Next
        Next
        If Rules IsNot Nothing Then
            Dim units As New HashSet(Of String)(Rules.ListedIDs("InfantryTypes", "VehicleTypes", "AircraftTypes").Select(Function(v) v.Item1), Comparer)
            For Each tf In taskForces.Where(Function(t) Values.ContainsKey(t))
                ' Only integer keys such as 0 or 1 count as member lines; keys like Name are
                ' passed over.
                For Each entry In Values(tf).Where(Function(kv) Integer.TryParse(kv.Key, Nothing))
                    ' Takes the text after the first comma, so "1,E1" gives "E1"; with no comma
                    ' IndexOf returns -1 and the whole value is used.
                    Dim unit = entry.Value.Item1.Substring(entry.Value.Item1.IndexOf(",") + 1).Trim
                    If Not units.Contains(unit) Then
                        own.Fault.Add(Info(entry.Value.Item2 - 1, "rules中没有注册的单位:" & unit, tf))
                    End If
                Next
            Next
        End If
        ' The base check's results come first, followed by this check's faults.
        Return MyBase.Check().Concat(own)
    End Function
End Class
