Namespace Tormevo.Model

    ''' <summary>
    ''' A vendor's assignment to a peer group, from its start date to its end date (open-ended when none).
    ''' </summary>
    Public Class PeerGroupAssignment
        Inherits ModelBase

        Public Property VendorID As Integer
        Public Property PeerGroupID As Integer
        Public Property StartDate As Date
        Public Property EndDate As Date?
        ''' <summary>Why the vendor was put in another group than the suggested one; Nothing when it was not.</summary>
        Public Property ManualOverrideReasonID As Integer?
        ''' <summary>The reason written out when the override reason is "Other".</summary>
        Public Property OtherOverrideReason As String

        ''' <summary>Saves the assignment (new when ID is 0); a new one takes its ID.</summary>
        Public Sub Save()
            ID = DataServicesFactory.GetVendorDataservice().SavePeerGroupAssignment(Me)
        End Sub

    End Class

End Namespace
