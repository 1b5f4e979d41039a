''' <summary>
''' Marks a vendor screen that is shown without the vendor header.
''' </summary>
Public Interface INotShowVendorHeader
End Interface
