Namespace Tormevo.Model

    ''' <summary>
    ''' IDs of the preferred methods of contact (Lookup.PreferredMethodOfContact rows); Print is 1 and
    ''' Email 2, as the communication queue writes them.
    ''' </summary>
    Public Enum PreferredMethodOfContact
        Print = 1
        Email = 2
        Telephone = 3
        EmailPrint = 4
        SMSEmail = 5
    End Enum

End Namespace
