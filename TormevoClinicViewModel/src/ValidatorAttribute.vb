''' <summary>
''' Abstract base for property validators that ValidationManager finds through reflection. It may be
''' repeated on one property and is inherited, and each subclass supplies Validate.
''' </summary>
<AttributeUsage(AttributeTargets.Property, AllowMultiple:=True, Inherited:=True)> _
Public MustInherit Class ValidatorAttribute
    Inherits Attribute
    Implements IValidator

#Region " Constructors "

    Protected Sub New()
    End Sub

#End Region

#Region " Public Methods "

    Public MustOverride Function Validate(ByVal name As String, ByVal value As Object) As String Implements IValidator.Validate

#End Region


End Class
