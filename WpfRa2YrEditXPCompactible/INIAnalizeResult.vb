' Holds INI analysis findings in three lists sorted by severity (messages, warnings and faults)
' and merges two results into one.
Imports WpfRa2YrEditXPCompactible.INIAnalizer

''' <summary>
''' 表示资讯、警告等信息。
''' </summary>
Public Class INIAnalizeResult
    Public ReadOnly Message As New List(Of INIAnalizeInfo)
    Public ReadOnly Warning As New List(Of INIAnalizeInfo)
    Public ReadOnly Fault As New List(Of INIAnalizeInfo)

    Public Sub New()
    End Sub

    Public Sub New(Msg As List(Of INIAnalizeInfo),
                   Warn As List(Of INIAnalizeInfo),
                   Fau As List(Of INIAnalizeInfo))
        Message = Msg
        Warning = Warn
        Fault = Fau
    End Sub

    Public Function Concat(AnotherResult As INIAnalizeResult) As INIAnalizeResult
        ' The new result holds this instance's own lists, so the AddRange calls below also append
        ' the other result's entries to this instance.
        Dim Result As New INIAnalizeResult(Message, Warning, Fault)
        Result.Message.AddRange(AnotherResult.Message)
        Result.Warning.AddRange(AnotherResult.Warning)
        Result.Fault.AddRange(AnotherResult.Fault)
        Return Result
    End Function
End Class
