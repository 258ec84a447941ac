''' <summary>
''' Tags a property with a display name, and maps each public property name of a type to its display
''' name.
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Public NotInheritable Class DataGridDisplayNameAttribute
    Inherits Attribute
    Public ReadOnly Name As String
    Public Shared Function GetValueDicFromType(tp As Type) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)
        For Each pr In tp.GetProperties
            Dim a = TryCast(Attribute.GetCustomAttribute(pr, GetType(DataGridDisplayNameAttribute)), DataGridDisplayNameAttribute)
            If a IsNot Nothing Then
                ' Add throws if the same property name comes up twice.
                d.Add(pr.Name, a.Name)
            Else
                ' A property without the attribute maps to its own name, so every property gets an
                ' entry.
                d.Add(pr.Name, pr.Name)
            End If
        Next
        Return d
    End Function

    Public Sub New(Name As String)
        Me.Name = Name
    End Sub
End Class
