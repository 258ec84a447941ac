''' <summary>
''' Extends Clsini and keeps its own copy of the raw INI text, either read from a path or given
''' directly. The text-only constructor also hands the text to the base class through initxt.
''' TrimLine ignores the stored text: it parses its argument with INIAnalizer and writes back only
''' the sections and keys found. Each section comes after a blank line, and each key as key=first
''' value item, under one header line.
''' </summary>
Public Class Ra2IniClass
    Inherits Clsini
#Region "存取文本"
    Dim iniText As String
    Public Sub New(ByVal ini路径 As String)
        MyBase.New(ini路径)
        iniText = ReadAllText(ini路径, 0)
    End Sub
    Public Sub New(不用ini路径 As Boolean, Text As String)
        iniText = Text
        MyBase.initxt = Text
    End Sub
#End Region

#Region "处理文本"
    ''' <summary>
    ''' 截修多余空格，删除无效的注释。
    ''' </summary>
    ''' <param name="str">输入字符串</param>
    ''' <returns>返回字符串。</returns>
    Public Function TrimLine(ByVal str As String) As String
        Dim inia1 As New INIAnalizer(str, False)
        Dim result As New Text.StringBuilder
        result.AppendLine(";由Cynera.Ra2CodeAnalysis格式化")
        For Each sec In inia1.Values.Keys 'section
            result.AppendLine()
            result.AppendLine("[" + sec + "]")
            For Each key In inia1.Values(sec)
                result.AppendLine(key.Key + "=" + key.Value.Item1)
            Next
        Next

        Return result.ToString

    End Function
#End Region

End Class
