Namespace Tormevo.Model

    ''' <summary>
    ''' What the vendor training calendar searches by: the date range, the state or local agency
    ''' holding the training (local agency 0 for the state's own), the training type, and for
    ''' a vendor's invitations the vendor.
    ''' </summary>
    Public Class ScheduledVendorTrainingEventSearchCriteria
        Inherits AppointmentSearchCriteriaBase

        Public Property StateAgencyID As Integer?
        Public Property LocalAgencyID As Integer?
        Public Property TrainingTypeID As Integer?
        Public Property VendorID As Integer?
        ''' <summary>The calendar's opening search, by dates and agency only.</summary>
        Public Property IsDefaultSearch As Boolean
    End Class

End Namespace
