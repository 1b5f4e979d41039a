Namespace Tormevo.Model

    ''' <summary>
    ''' A vendor's assignment to a peer group from a date on; the assignment without an end date is
    ''' the vendor's current one.
    ''' </summary>
    Public Class VendorPeerGroupAssignment
        Inherits ModelBase

        Public Property VendorID As Integer
        Public Property PeerGroupID As Integer
        Public Property EffectiveDate As Date
        ''' <summary>The day a later assignment took over; Nothing for the current assignment.</summary>
        Public Property EndDate As Date?
        Public Property AssignedByAppUserID As Integer?

    End Class

End Namespace
