''' <summary>
''' Screen of a monitoring visit to a vendor.
''' </summary>
Public Class VendorMonitoringVisit
    Inherits ViewModelBase
End Class
