Namespace Tormevo.Model

    ''' <summary>
    ''' Activity types of the EBT journal rows (JournalTransactionHistory.ActivityTypeID): 305 is the
    ''' purchases row the vendor search reads.
    ''' </summary>
    Public Enum JournalActivityTypes
        EBT = 301
        EBTCardDeactivation = 302
        FoodInstrument = 303
        Purchases = 305
    End Enum

End Namespace
