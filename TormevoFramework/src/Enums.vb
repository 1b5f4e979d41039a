''' <summary>
''' Helpers for enumeration values.
''' </summary>
Public NotInheritable Class Enums

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The text of the value's Description attribute, or the value's name when it has none.
    ''' </summary>
    Public Shared Function GetDescription(Value As [Enum]) As String
        Dim Field = Value.GetType().GetField(Value.ToString())
        Dim Description = If(Field Is Nothing, Nothing, DirectCast(Attribute.GetCustomAttribute(Field, GetType(System.ComponentModel.DescriptionAttribute)), System.ComponentModel.DescriptionAttribute))
        Return If(Description Is Nothing, Value.ToString(), Description.Description)
    End Function
End Class
