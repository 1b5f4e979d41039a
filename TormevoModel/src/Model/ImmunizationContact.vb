Namespace Tormevo.Model
    ''' <summary>
    ''' Immunization Contact record, as the view models read it.
    ''' </summary>
    Public Class ImmunizationContact
        Inherits ModelBase

        Public Property ScannedDocuments As List(Of ScannedDocument)
        Public Property CommentThreadID As Integer?
        Public Property ImmunizationStatus As Lookup.ImmunizationStatus
        Public Property ctImmunizationStatusID As Integer
        Public Property Individual As Individual
        Public Property ContactStaffAppUser As AppUser
        Public Property ContactDate As Date

        ''' <summary>Stores the contact for that application and takes the ID it was stored under.</summary>
        Public Sub AddOrUpdateImmunizationContact(ApplicationID As Integer)
            ID = DataServicesFactory.GetCertificationDataService().SaveImmunizationContact(Me, ApplicationID)
        End Sub
    End Class
End Namespace
