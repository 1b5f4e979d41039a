Namespace Tormevo.Model

    ''' <summary>
    ''' Creation status IDs of a food instrument (ctFICreationStatusID): new instruments are created
    ''' with 1, reprinted ones get 2 with their print date, farmers' market booklets handed out 3.
    ''' </summary>
    Public Enum FoodInstrumentCreationStatus
        Created = 1
        Printed = 2
        Sent = 3
        ''' <summary>Voided (seeded; the first of the statuses 4 to 8 that the screens take for voided ones).</summary>
        Voided = 4
        ''' <summary>Printed vouchers whose inventory update is still to be confirmed (the screens take 4 to 8 for voided ones).</summary>
        Pending = 9

        ''' <summary>Created with no inventory update yet (the manual food instruments are created with it).</summary>
        InventoryNotUpdated = Created
    End Enum

End Namespace
