Namespace Tormevo.Model

    ''' <summary>
    ''' A family's preferred method of contact (Family.PreferredMethodOfContactID, the ID of
    ''' Lookup.PreferredMethodOfContact), as the communication queue sends by it.
    ''' </summary>
    Public Enum PreferredMethodOfContact
        Print = 1
        Email = 2
        Telephone = 3
        EmailPrint = 4
        ''' <summary>Text messages (sent through the phone carrier's SMS gateway).</summary>
        SMSEmail = 5
    End Enum

End Namespace
