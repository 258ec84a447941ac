' Partial help-provider class that holds two string-keyed dictionaries of rules data.
Partial Public Class RulesHelpProvider : Inherits HelpDataProvider : Implements IHelpProvider
    Private RulesTypes, RulesHelp As Dictionary(Of String, String)

End Class
