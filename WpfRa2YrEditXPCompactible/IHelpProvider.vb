''' <summary>
''' 提供键的帮助文本。
''' </summary>
Public Interface IHelpProvider
    Function GetHelpText(code As String) As String
End Interface
