''' <summary>
''' Which of a vendor's authorizations the printout is for.
''' </summary>
Public Enum SelectedVendorAuthorizationPrintoutEnum
    Past = 1
    Present = 2
    Future = 3
End Enum
