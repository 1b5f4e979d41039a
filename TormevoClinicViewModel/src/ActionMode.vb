''' <summary>
''' Add, Edit and View modes are stored in a byte and numbered 1 to 3, and zero has no name.
''' </summary>
Public Enum ActionMode As Byte
    Add = 1
    Edit
    View
End Enum
