''' <summary>
''' Action kinds numbered 0 to 3 and declared Friend, so only this assembly can see them.
''' </summary>
Friend Enum CaseFileActionType
    Investigation
    Sanction
    Appeal
    Hearing
End Enum
