Namespace Tormevo.Model
    ''' <summary>
    ''' What the Medicaid billing files are searched by: the state agency, the file dates, the party billed and the resolution status.
    ''' </summary>
    Public Class MedicaidBillingFileFilter
        ''' <summary>The state agency that sent the files.</summary>
        Public Property StateAgencyID As Integer
        ''' <summary>The first file date.</summary>
        Public Property StartDate As Date
        ''' <summary>The last file date.</summary>
        Public Property EndDate As Date
        ''' <summary>The party billed; 0 for any.</summary>
        Public Property lkThirdPartyBillingPartyID As Integer
        ''' <summary>The resolution status; NotSet for any.</summary>
        Public Property Status As MedicaidBillingFile.ResolutionStatus
    End Class
End Namespace
