''' <summary>
''' Tests for the INI analysers, help providers, usage guessing, formatting and text helpers of the
''' two editor projects. Each test builds INI text with Lines, runs an analyser or provider on it,
''' and compares reported line numbers, keys or text with expected values. Rules analysis is passed
''' into the art and AI analysers and into usage guessing, and the tests check what changes when it
''' is Nothing.
''' </summary>
Public Class AnalysisTests

    Private Shared Function Lines(ParamArray ls As String()) As String
        Return String.Join(vbCrLf, ls)
    End Function

    ''' <summary>
    ''' Sorted, so the order in which an analyser reports its findings does not matter to the
    ''' assertions.
    ''' </summary>
    Private Shared Function LinesOf(infos As IEnumerable(Of INIAnalizeInfo)) As Integer()
        Return infos.Select(Function(i) i.LineNumber).OrderBy(Function(n) n).ToArray
    End Function

    ''' <summary>
    ''' E1 has an Image key, MTNK has none, and E2 is listed without a section of its own.
    ''' </summary>
    Private Shared ReadOnly RulesText As String = Lines(
        "[InfantryTypes]",
        "0=E1",
        "1=E2 ; no section",
        "[VehicleTypes]",
        "0=MTNK",
        "[E1]",
        "Strength=125",
        "Image=GI",
        "[MTNK]",
        "Strength=300")

    <Fact>
    Public Sub RulesCheck_FaultsAndWarningsWithTheirLines()
        Dim text = Lines(
            "x=1",
            "[InfantryTypes]",
            "0=E1",
            "1=E2",
            "[E1]",
            "Strength=125",
            "Strength=100",
            "oops",
            "[E1]",
            "[Broken")
        ' The expected faults are, in the input, a key before any section (1), E2 listed without a
        ' section (4), a line with no '=' (8) and an unclosed header (10); the warnings are the
        ' repeated Strength (7) and the repeated [E1] (9).
        Dim result = New RulesAnalizer(text, False).Check()
        Assert.Equal({1, 4, 8, 10}, LinesOf(result.Fault))
        Assert.Equal({7, 9}, LinesOf(result.Warning))
        Dim missing = result.Fault.Single(Function(i) i.LineNumber = 4)
        Assert.Equal("1=E2", missing.LineText)
        Assert.Equal("InfantryTypes", missing.MainKey)
    End Sub

    <Fact>
    Public Sub ArtCheck_WarnsForRegisteredUnitsWithoutImageSection()
        Dim rules As New RulesAnalizer(RulesText, False)
        Dim result = New ArtAnalizer(Lines("[E1]", "Voxel=no", "[E2]"), rules, False).Check()
        Assert.Empty(result.Fault)
        ' GI is E1's image and MTNK has no image, so these are the names expected without art
        ' sections; E2 has one.
        Assert.Equal({"GI", "MTNK"}, result.Warning.Select(Function(i) i.MainKey).OrderBy(Function(k) k).ToArray)
        Assert.All(result.Warning, Sub(i) Assert.Equal(0, i.LineNumber))
    End Sub

    <Fact>
    Public Sub AICheck_FaultsForMissingSectionsAndUnknownReferences()
        Dim text = Lines(
            "[TaskForces]",
            "0=TF1",
            "1=TF2",
            "[ScriptTypes]",
            "0=S1",
            "[TeamTypes]",
            "0=T1",
            "[TF1]",
            "Name=Tanks",
            "0=2,MTNK",
            "1=1,XX",
            "[S1]",
            "0=0,1",
            "[T1]",
            "Script=S9",
            "TaskForce=TF1",
            "[AITriggerTypes]",
            "A1=T1,<none>")
        Dim result = New AIAnalizer(text, New RulesAnalizer(RulesText, False), False).Check()
        ' Expected faults are TF2 listed without a section (3), the unknown unit XX (11) and the
        ' unknown script S9 (15).
        Assert.Equal({3, 11, 15}, LinesOf(result.Fault))
        Assert.Empty(result.Warning)
    End Sub

    <Fact>
    Public Sub MissingRulesAnalysis_OnlyTheFilesOwnChecksRun()
        ' Without rules analysis there is no list of units to check art sections or task force
        ' members against.
        Assert.Empty(New ArtAnalizer(Lines("[E1]"), Nothing, False).Check().Warning)
        Dim ai = New AIAnalizer(Lines("[TaskForces]", "0=TF1", "[TF1]", "0=1,XX"), Nothing, False).Check()
        Assert.Empty(ai.Fault)
        Assert.Equal(String.Empty, New HelpDataProvider().DeepAnalizeFormatUsage("Strength", "Strength", Nothing, False))
    End Sub

    <Fact>
    Public Sub CompareText_MatchesSectionsAndKeysWithoutRegardToCase()
        Dim text = Lines("[Unit]", "Speed=4", "[UNIT]", "speed=6")
        Dim exact As New INIAnalizer(text, False)
        ' With exact case, [Unit] and [UNIT] are two sections, so there is no duplicate warning.
        Assert.Equal(2, exact.Values.Count)
        Assert.Empty(exact.Check().Warning)
        Dim anyCase As New INIAnalizer(text, True)
        Assert.Equal("6", anyCase.Values("unit")("SPEED").Item1)
        ' Item2 is 4, the line of the later speed=6, which replaced the first value as Item1
        ' shows.
        Assert.Equal(4, anyCase.Values("Unit")("Speed").Item2)
        Assert.Equal({3, 4}, LinesOf(anyCase.Check().Warning))
        Dim help As New HelpDataProvider
        Assert.Equal("Dim speed As Integer", help.DeepAnalizeFormatUsage("SPEED", "speed", anyCase, True))
        Assert.Equal(String.Empty, help.DeepAnalizeFormatUsage("SPEED", "speed", exact, False))
    End Sub

    <Fact>
    Public Sub TrimLine_RewritesSectionsAndLastValuesWithoutComments()
        Dim text = Lines("; header", "[A]", "  k = 1 ; note", "k=2", "j=x", "[B]", "[A]", "m=3")
        ' Expected: the header comment is replaced by a fixed first line, the two [A] sections are
        ' merged, k keeps its last value 2 without its trailing comment, and each section is
        ' followed by an empty line.
        Dim expected = String.Join(Environment.NewLine, {";由Cynera.Ra2CodeAnalysis格式化", "", "[A]", "k=2", "j=x", "m=3", "", "[B]", ""})
        ' Both projects must give the same result, and the output uses Environment.NewLine even
        ' though the input uses vbCrLf.
        Assert.Equal(expected, New WpfRa2YrEditXPCompactible.Ra2IniClass(True, "").TrimLine(text))
        Assert.Equal(expected, New WpfRa2YrEdit.Ra2IniClass(True, "").TrimLine(text))
    End Sub

    <Fact>
    Public Sub HelpProviders_GiveHelpWithUsageOnlyForKnownTypes()
        Dim rules As IHelpProvider = New Cynera.Ra2CodeAnalysis.RulesHelpProvider
        Assert.Contains(vbCrLf & "用法", rules.GetHelpText("Strength"))
        Assert.EndsWith("Dim Strength As Integer", rules.GetHelpText("Strength"))
        Assert.EndsWith("Dim Script As ClassID", New AIHelpProvider().GetHelpText("Script"))
        Dim art As IHelpProvider = New ArtHelpProvider
        Assert.StartsWith("指定该单位使用哪个SHP文件作为图标", art.GetHelpText("Cameo"))
        ' Lookups are case sensitive, and Nothing gives an empty string.
        Assert.Equal(String.Empty, art.GetHelpText("cameo"))
        Assert.Equal(String.Empty, art.GetHelpText(Nothing))
    End Sub

    <Fact>
    Public Sub GuessedUsage_FromTheValuesOfTheAnalysis()
        Dim ana As New INIAnalizer(Lines(
            "[E1]", "Image=GI", "Cloak=yes", "Speed=1.5", "Rate=50%", "Armor=flak", "Weapons=1,2", "Strength=125",
            "[GI]", "Speed=2", "Cloak=no", "Weapons=3"), False)
        Dim help As New HelpDataProvider
        ' Expected types follow the values: yes/no Boolean, 1.5 Single, 50% Percentage, 1,2 a list
        ' of integers, and GI ClassID because GI is a section; Speed stays Single although [GI]
        ' has 2.
        Assert.Equal(Lines("Dim Image As ClassID", "Dim Cloak As Boolean", "Dim Speed As Single", "Dim Rate As Percentage",
                           "Dim Armor As String", "Dim Weapons As IEnumerable(Of Integer)", "Dim Strength As Integer"),
                     help.DeepAnalizeFormatUsage("E1", "E1", ana, False))
        Assert.Equal("Dim Cloak As Boolean", help.DeepAnalizeFormatUsage("Cloak", "Cloak", ana, False))
        Assert.Equal(String.Empty, help.DeepAnalizeFormatUsage("Nothing", "Nothing", ana, False))
    End Sub

    <Fact>
    Public Sub WordUnderIndex_AndCommentTest()
        Dim text = Lines("[E1]", "Primary=M60 ; Weapon.Name_2")
        Assert.Equal("Primary", text.SelectWord(text.IndexOf("mary")))
        Assert.Equal("E1", text.SelectWord(1))
        Assert.Equal("", text.SelectWord(text.IndexOf("=")))
        Assert.Equal("Weapon.Name_2", text.SelectWord(text.IndexOf("Name")))
        Assert.False(text.IsComment(text.IndexOf("M60")))
        Assert.True(text.IsComment(text.IndexOf("Weapon")))
        ' Index 4 is the E on the second line, so a ';' on an earlier line does not make it a
        ' comment.
        Assert.False(Lines(";x", "E1").IsComment(4))
    End Sub
End Class
