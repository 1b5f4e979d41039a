Namespace Tormevo.Model

    ''' <summary>
    ''' The reporter (complainer) or subject (complainee) of a customer service issue: a family, a
    ''' vendor, a WIC staff user, a location, a policy and procedure, or other text.
    ''' </summary>
    Public Class CustomerServiceIssueParty
        Inherits ModelBase

        Public Property IsComplaintee As Boolean
        Public Property FamilyID As Integer?
        Public Property VendorID As Integer?
        Public Property AppUserID As Integer?
        Public Property StateID As Integer?
        Public Property LocalAgemcyID As Integer?
        Public Property ClinicID As Integer?
        Public Property Other As String
        Public Property PolicyAndProcedure As String

        ''' <summary>Saves the party; returns it as saved (with its ID).</summary>
        Public Function Save() As CustomerServiceIssueParty
            Return DataServicesFactory.GetCommonDataservice().SaveCustomerServiceIssueParty(Me)
        End Function

    End Class

End Namespace
