''' <summary>
''' The choices of the vendor authorization printout: the vendor, its past, present and future
''' authorizations (ID, status, contract dates, whether each is offered) and the one chosen.
''' </summary>
Public Interface VendorAuthorizationPrintoutInterface
    Property VendorID As Integer?
    Property SelectedAuthorizationPrintout As SelectedVendorAuthorizationPrintoutEnum
    Property SelectedVendorAuthorizationID As Integer?
    Property SelectionCount As Integer

    Property PastAuthorizationVisible As Boolean
    Property PastVendorAuthorizationID As Integer?
    Property PastVendorAuthorizationStatusID As Integer?
    Property PastContractStartDate As Date?
    Property PastContractEndDate As Date?

    Property PresentAuthorizationVisible As Boolean
    Property PresentVendorAuthorizationID As Integer?
    Property PresentVendorAuthorizationStatusID As Integer?
    Property PresentContractStartDate As Date?
    Property PresentContractEndDate As Date?

    Property FutureAuthorizationVisible As Boolean
    Property FutureVendorAuthorizationID As Integer?
    Property FutureVendorAuthorizationStatusID As Integer?
    Property FutureContractStartDate As Date?
    Property FutureContractEndDate As Date?
End Interface
