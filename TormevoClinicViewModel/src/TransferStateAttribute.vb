''' <summary>
''' A marker attribute that carries no data and can be placed only on properties.
''' </summary>
<AttributeUsage(AttributeTargets.Property)> _
Public Class TransferStateAttribute
    Inherits Attribute

    Public Sub New()

    End Sub

End Class
