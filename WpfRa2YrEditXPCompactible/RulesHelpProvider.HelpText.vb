' Supplies help for a code by passing it, together with the RulesHelp and RulesTypes tables, to
' GetHelpTextWithUsage.
Partial Public Class RulesHelpProvider
    Inherits HelpDataProvider
    Implements IHelpProvider

    Public Function GetHelpText(code As String) As String Implements IHelpProvider.GetHelpText
        Return GetHelpTextWithUsage(code, RulesHelp, RulesTypes)
    End Function

End Class
