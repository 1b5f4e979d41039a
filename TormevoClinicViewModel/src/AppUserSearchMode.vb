''' <summary>
''' Two user search modes numbered 1 and 2, and zero has no name.
''' </summary>
Public Enum AppUserSearchMode
    RoleModification = 1
    ManageUser
End Enum
