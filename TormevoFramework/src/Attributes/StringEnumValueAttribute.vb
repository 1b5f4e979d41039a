Namespace Attributes
    ''' <summary>
    ''' Gives an enum member a display string, read back by the StringValue extension.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field)>
    Public Class StringEnumValueAttribute
        Inherits Attribute

        Public Sub New(value As String)
            Me.Value = value
        End Sub

        Public ReadOnly Property Value As String
    End Class
End Namespace
