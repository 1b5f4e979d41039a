''' <summary>
''' Three shell kinds, with ParticipantShell as zero and the default value.
''' </summary>
Public Enum Shells
    ParticipantShell
    VendorShell
    FamilySummary
End Enum
