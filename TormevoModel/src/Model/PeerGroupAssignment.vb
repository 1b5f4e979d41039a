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

        ''' <summary>Saves the assignment (new when ID is 0); a new one takes its ID.</summary>
        Public Sub Save()
            ID = DataServicesFactory.GetVendorDataservice().SavePeerGroupAssignment(Me)
        End Sub

    End Class

End Namespace
