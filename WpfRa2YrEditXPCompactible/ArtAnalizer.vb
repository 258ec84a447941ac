''' <summary>
''' 检查art：rules中注册的每个步兵、载具、飞行器和建筑都要有图像节(rules中Image=指定的名字，没有则用ID)。
''' 没有rules分析时只做基本检查。
''' </summary>
Public Class ArtAnalizer
    Inherits INIAnalizer

    Private ReadOnly Rules As RulesAnalizer

    Public Sub New(text As String, rules As RulesAnalizer, compareText As Boolean)
        MyBase.New(text, compareText)
        Me.Rules = rules
    End Sub

    Public Overrides Function Check() As INIAnalizeResult
        Dim own As New INIAnalizeResult
        If Rules IsNot Nothing Then
            ' Each registered ID comes as (ID, line number) from the four list sections. An ID
            ' listed more than once is checked once per listing.
            For Each id In Rules.ListedIDs("InfantryTypes", "VehicleTypes", "AircraftTypes", "BuildingTypes")
                Dim image = id.Item1
                If Rules.Values.ContainsKey(id.Item1) AndAlso Rules.Values(id.Item1).ContainsKey("Image") Then
                    image = Rules.Values(id.Item1)("Image").Item1
                End If
                If Not Values.ContainsKey(image) Then
                    own.Warning.Add(New INIAnalizeInfo(0, "rules中的" & id.Item1 & "没有art节", "", image))
                End If
            Next
        End If
        Return MyBase.Check().Concat(own)
    End Function
End Class
