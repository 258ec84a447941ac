' Holds one text fragment with a vertical offset and an inactive flag, and returns the text from
' ToString.
Imports Ra2CodeAnalysis

Public Class CodeBlock
    Public Property NotActive As Boolean
    Public Property OffsetY As Single
    Public Property Text As String
    Public Overrides Function ToString() As String
        Return Text
    End Function
    Public Sub New(ts As String, offset As Single, Optional active As Boolean = True)
        Text = ts
        OffsetY = offset
        ' Stored inverted, so leaving out active gives NotActive False.
        NotActive = Not active
    End Sub
    Public Sub New()

    End Sub
End Class
