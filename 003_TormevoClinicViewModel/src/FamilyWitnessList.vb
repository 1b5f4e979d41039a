''' <summary>
''' The people of a family who can witness the issuance of farmers market booklets (a parent,
''' guardian or caretaker, or a proxy).
''' </summary>
Public Class FamilyWitnessList
    Inherits ViewModelBase

    Public Enum WitnessType
        ParentGuardianCaretaker = 1
        Proxy = 2
    End Enum
End Class
