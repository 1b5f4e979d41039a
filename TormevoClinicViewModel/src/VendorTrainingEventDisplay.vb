''' <summary>
''' One vendor training event as listed on the vendor training schedule.
''' </summary>
Public Class VendorTrainingEventDisplay
    Inherits ViewModelBase
End Class
