''' <summary>
''' Holds one read-only result row of an INI analysis: a line number, description, line text and
''' main key, all set once by the constructor. Each property carries a DataGridDisplayName attribute
''' with a Chinese label: line number, description, text and main key.
''' </summary>
Public Class INIAnalizeInfo
    Private _LineNumber As Integer
    <DataGridDisplayName("行号")>
    Public ReadOnly Property LineNumber As Integer
        Get
            Return _LineNumber
        End Get
    End Property
    Private _Description As String
    <DataGridDisplayName("描述")>
    Public ReadOnly Property Description As String
        Get
            Return _Description
        End Get
    End Property
    Private _LineText As String
    <DataGridDisplayName("文本")>
    Public ReadOnly Property LineText As String
        Get
            Return _LineText
        End Get
    End Property
    Private _MainKey As String
    <DataGridDisplayName("主键")>
    Public ReadOnly Property MainKey As String
        Get
            Return _MainKey
        End Get
    End Property
    Public Sub New(Ln As Integer, Desc As String, Text As String, MK As String)
        _LineNumber = Ln
        _Description = Desc
        _LineText = Text
        _MainKey = MK
    End Sub
End Class
