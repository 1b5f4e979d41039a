''' <summary>
''' Four settings with explicit values 0 to 3 that pair child or woman with contacts or no contacts.
''' </summary>
Public Enum VisibilitySetting
    ChildContacts = 0
    ChildNoContacts = 1
    WomanContacts = 2
    WomanNoContacts = 3
End Enum
