''' <summary>
''' Details of a vendor training event opened from the vendor training calendar.
''' </summary>
Public Class VendorTrainingEventDetails
    Inherits ViewModelBase
End Class
