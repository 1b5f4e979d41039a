''' <summary>
''' A vendor screen that decides for itself, through DoNotShowVendorHeader, whether the vendor
''' header is shown.
''' </summary>
Public Interface IOverrideShowVendorHeader
    Property DoNotShowVendorHeader As Boolean
End Interface
