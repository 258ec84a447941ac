' Wraps INI content, loaded from a path or taken as text, in a Clsini, and can rewrite INI text
' into a uniform layout.
Imports Cynera.Ra2CodeAnalysis
Imports System.Text
Public Class Ra2IniClass
    Inherits Clsini
    Public Sub New(ByVal ini路径 As String)
        MyBase.New(ini路径)
        iniText = ReadAllText(ini路径, 0)
    End Sub
    Public Sub New(ByVal 不用ini路径 As Boolean, ByVal Text As String)
        iniText = Text
        initxt = Text
    End Sub
    Private iniText As String
    ''' <summary>
    ''' Parses str and emits a header line, then for each section a blank line, "[name]", and
    ''' key=value lines; only Item1 of each value is written.
    ''' </summary>
    Public Function TrimLine(ByVal str As String) As String
        Dim i As New INIAnalizer(str, False)
        Dim ret As New StringBuilder
        ret.AppendLine(";由Cynera.Ra2CodeAnalysis格式化")
        For Each sectionName In i.Values.Keys
            ret.AppendLine()
            ret.AppendLine("[" & sectionName & "]")
            For Each p In i.Values(sectionName)
                ret.AppendLine(p.Key & "=" & p.Value.Item1)
            Next
        Next
        Return ret.ToString
    End Function
End Class
