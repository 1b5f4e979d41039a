Namespace Tormevo.Model
    ''' <summary>
    ''' Referral Contact record, as the view models read it.
    ''' </summary>
    Public Class ReferralContact
        Inherits ModelBase

        Public Property IndividualID As Integer
        Public Property Individual As Individual
        Public Property IndividualIsExists As Boolean
        Public Property Notice As String
        Public Property ContactStaffAppUser As AppUser
        Public Property ContactDate As Date
        Public Property ReferralContactDetails As List(Of ReferralContactDetail)
        ''' <summary>
        ''' The referral organizations of that search type (and program, when given) near the home or
        ''' clinic position within Miles, or in the county, or in the zip code, whichever is given.
        ''' </summary>
        Public Shared Function GetListOfReferredOrganization(Latitude As Decimal?, Longitude As Decimal?, ClinicLatitude As Decimal?, ClinicLongitude As Decimal?, ProgramID As Integer?, Miles As Integer?, SearchType As String, CountyID As Integer?, ZipCode As String) As List(Of Organization)
            Return DataServicesFactory.GetFamilyDataservice().GetListOfReferredOrganization(Latitude, Longitude, ClinicLatitude, ClinicLongitude, ProgramID, Miles, SearchType, CountyID, ZipCode)
        End Function

        ''' <summary>The referral contacts of those individuals.</summary>
        Public Shared Function GetFamilyReferralHistory(IndividualIDs As List(Of Integer)) As List(Of ReferralContact)
            Return DataServicesFactory.GetFamilyDataservice().GetReferralContactsByIndividualIDs(IndividualIDs)
        End Function

        ''' <summary>Saves the referral contacts with their details; True once saved.</summary>
        Public Shared Function SaveReferralContact(Contacts As List(Of ReferralContact)) As Boolean
            Return DataServicesFactory.GetFamilyDataservice().SaveReferralContacts(Contacts)
        End Function

        Public Sub SaveOrUpdateReferralContactDetail(Detail As ReferralContactDetail, ReferralContactID As Integer)
            Detail.ReferralContactID = ReferralContactID
            Detail.ID = DataServicesFactory.GetFamilyDataservice().SaveReferralContactDetail(Detail)
        End Sub

        Public Shared Sub DeleteReferralContactDetail(ReferralContactDetailID As Integer)
            DataServicesFactory.GetFamilyDataservice().DeleteReferralContactDetail(ReferralContactDetailID)
        End Sub
    End Class
End Namespace
