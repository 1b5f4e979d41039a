''' <summary>
''' Three pairs of values, Yes and No, Active and Inactive, System and User, are numbered 1 to 6.
''' Each has a StringEnumValue text equal to its name, and zero has no name.
''' </summary>
Public Enum ProductTypeBoolValue
    <Framework.Attributes.StringEnumValue("Yes")>
    Yes = 1
    <Framework.Attributes.StringEnumValue("No")>
    No
    <Framework.Attributes.StringEnumValue("Active")>
    Active
    <Framework.Attributes.StringEnumValue("Inactive")>
    Inactive
    <Framework.Attributes.StringEnumValue("System")>
    System
    <Framework.Attributes.StringEnumValue("User")>
    User
End Enum
