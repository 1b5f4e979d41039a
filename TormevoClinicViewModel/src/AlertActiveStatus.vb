''' <summary>
''' Alert states where Active is zero, so an unset value reads as Active.
''' </summary>
Public Enum AlertActiveStatus
    Active
    Inactive
End Enum
