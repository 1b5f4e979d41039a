''' <summary>
''' Marks a property whose changes do not count as a modification of the object that holds it
''' (for example, a calendar day's IsHidden, which only changes what the view shows).
''' </summary>
<AttributeUsage(AttributeTargets.Property, AllowMultiple:=False)>
Public NotInheritable Class DoNotCheckModifiedAttribute
    Inherits Attribute
End Class
