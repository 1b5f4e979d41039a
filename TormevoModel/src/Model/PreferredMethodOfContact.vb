Namespace Tormevo.Model

    ''' <summary>
    ''' A family's preferred method of contact (Family.PreferredMethodOfContactID, the ID of
    ''' Lookup.PreferredMethodOfContact), as the communication queue sends by it.
    ''' </summary>
    Public Enum PreferredMethodOfContact
        Print = 1
        Email = 2
        Telephone = 3
        SMSEmail = 4
        EmailPrint = 5
    End Enum

End Namespace
