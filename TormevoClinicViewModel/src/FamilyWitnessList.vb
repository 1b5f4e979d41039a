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

    ''' <summary>One witness: its type and the ParentGuardianCaretaker or Proxy it stands for.</summary>
    Public Class Witness
        Public Property Witnesstype As WitnessType
        Public Property WitnessValue As Object
    End Class

    ''' <summary>The witness chosen for the issuance being signed.</summary>
    Public Property SelectedWitness As Witness
End Class
