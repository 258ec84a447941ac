''' <summary>
''' 检查rules：除基本检查外，注册的单位、建筑、弹头和超级武器都要有自己的节。
''' </summary>
Public Class RulesAnalizer
    Inherits INIAnalizer

    Public Sub New(text As String, compareText As Boolean)
        MyBase.New(text, compareText)
    End Sub

    Public Overrides Function Check() As INIAnalizeResult
        ' Findings for the six registry sections are gathered in their own result, so they can be
        ' combined with the base checks' result on return.
        Dim own As New INIAnalizeResult
        CheckListed(own, "InfantryTypes", "VehicleTypes", "AircraftTypes", "BuildingTypes", "Warheads", "SuperWeaponTypes")
        Return MyBase.Check().Concat(own)
    End Function
End Class
