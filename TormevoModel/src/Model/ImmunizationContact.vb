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

        ''' <summary>Stores the contact (its status by ID too) for that application and takes the ID it was stored under.</summary>
        Public Sub AddOrUpdateImmunizationContact(ApplicationID As Integer)
            If ImmunizationStatus IsNot Nothing Then ctImmunizationStatusID = ImmunizationStatus.ID
            ID = DataServicesFactory.GetCertificationDataService().SaveImmunizationContact(Me, ApplicationID)
        End Sub
        ''' <summary>Immunization statuses (ctImmunizationStatusID), each with the name the status lookup shows.</summary>
        Public Enum ImmunizationStatusEnum
            <Framework.Attributes.StringEnumValue("Unknown")> Unknown = 1
            <Framework.Attributes.StringEnumValue("Up-to-Date")> UpToDate = 2
            <Framework.Attributes.StringEnumValue("Not-Up-to-Date")> NotUpToDate = 3
            <Framework.Attributes.StringEnumValue("Allow")> Allow = 4
            <Framework.Attributes.StringEnumValue("Defer")> Defer = 5
            <Framework.Attributes.StringEnumValue("Refer")> Refer = 6
        End Enum

        ''' <summary>
        ''' Asks the immunization registry whether the individual is up to date: Item1 is its answer
        ''' ("Y" records kept, "N" none), or Nothing when the registry could not answer, with the
        ''' message in Item2.
        ''' </summary>
        Public Function CheckImmunizationStatus(Individual As Individual, UserName As String, ClinicID As Integer) As Tuple(Of String, String)
            Return DataServicesFactory.GetCertificationDataService().CheckImmunizationStatus(Individual.ID, UserName, ClinicID)
        End Function
    End Class
End Namespace
