Namespace Tormevo.Model
    ''' <summary>
    ''' What the Medicaid billing file management screen searches the billing files by.
    ''' </summary>
    Public Class MedicaidBillingFileFilter
        Public Property StateAgencyID As Integer
        ''' <summary>Files dated from this day on; Nothing for no lower bound.</summary>
        Public Property StartDate As Date?
        ''' <summary>Files dated up to this day; Nothing for no upper bound.</summary>
        Public Property EndDate As Date?
        ''' <summary>The third-party billing party; 0 for any.</summary>
        Public Property lkThirdPartyBillingPartyID As Integer
        ''' <summary>The files' resolution status; NotSet for any.</summary>
        Public Property Status As MedicaidBillingFile.ResolutionStatus
    End Class
End Namespace
