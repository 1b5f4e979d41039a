''' <summary>
''' Journal of the transactions of one food instrument.
''' </summary>
Public Class FoodInstrumentJournalTransaction
    Inherits ViewModelBase
End Class
