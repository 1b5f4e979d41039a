Namespace Tormevo.Model
    ''' <summary>
    ''' One vendor's row of a mass peer group evaluation: its current, suggested and next-best peer
    ''' groups and the figures they were judged by.
    ''' </summary>
    Public Class MassPeerGroupEvalItem
        Public Property SelectedStateAgencyID As Integer?
        Public Property VendorID As Integer
        Public Property WicID As String
        Public Property VendorName As String
        Public Property ParentOwner As String
        Public Property StoreType As String
        Public Property InitialAuthDate As Date?
        Public Property PeerGroupChangeDate As Date?
        Public Property VendorsAnnualSales As Decimal
        Public Property VendorsNumberOfParticipantsServed As Integer
        Public Property VendorsPopulationCenterSize As Integer
        ''' <summary>
        ''' Each of the three peer groups is held as an ID and a name, set separately; changing an
        ''' ID here does not update its name, so set both together.
        ''' </summary>
        Public Property CurrentPeerGroupID As Integer
        Public Property CurrentPeerGroupName As String
        Public Property SuggestedPeerGroupID As Integer
        Public Property SuggestedPeerGroupName As String
        Public Property NextBestPeerGroupID As Integer
        Public Property NextBestPeerGroupName As String
        ''' <summary>
        ''' Unlike VendorsAnnualSales, these three totals are nullable, so code that sums or
        ''' compares them must handle Nothing.
        ''' </summary>
        Public Property Sales03Months As Decimal?
        Public Property Sales06Months As Decimal?
        Public Property Sales12Months As Decimal?
        ''' <summary>
        ''' Selected, SelectedSuggested and SelectedNextBest are separate flags; nothing in this
        ''' class keeps them exclusive, so callers must clear one when setting another if only one
        ''' choice should stand.
        ''' </summary>
        Public Property Selected As Boolean
        Public Property SelectedSuggested As Boolean
        Public Property SelectedNextBest As Boolean
        Public Property Enabled As Boolean
        Public Property Applicant As Boolean
        Public Property Override As Boolean
    End Class
End Namespace
