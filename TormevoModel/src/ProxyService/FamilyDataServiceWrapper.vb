Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the family data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class FamilyDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.IFamilyDataService)
        Implements Model.IFamilyDataService

        Public Sub New()
            MyBase.New("FamilyService")
        End Sub

        Public Function DataEncode(Value As String) As String Implements Model.IFamilyDataSvc.DataEncode
            Return Service.DataEncode(Value)
        End Function

        Public Function GetIndividualIDByParticipantID(ParticipantID As String) As Integer? Implements Model.IFamilyDataService.GetIndividualIDByParticipantID
            Return Service.GetIndividualIDByParticipantID(ParticipantID)
        End Function

        Public Function GetMultipleFamilies(FamilyIDs As List(Of Integer)) As List(Of Model.Family) Implements Model.IFamilyDataService.GetMultipleFamilies
            Return Service.GetMultipleFamilies(FamilyIDs)
        End Function

        Public Sub SaveCndsTxHistory(Record As Model.CndsTransactionHistory) Implements Model.IFamilyDataService.SaveCndsTxHistory
            Service.SaveCndsTxHistory(Record)
        End Sub

        ' b5

        Public Function GetFamily(FamilyID As Integer) As Model.Family Implements Model.IFamilyDataService.GetFamily
            Return Service.GetFamily(FamilyID)
        End Function

        Public Function SaveFamily(Family As Model.Family) As Integer Implements Model.IFamilyDataService.SaveFamily
            Return Service.SaveFamily(Family)
        End Function

        Public Function GetIndividual(IndividualID As Integer) As Model.Individual Implements Model.IFamilyDataService.GetIndividual
            Return Service.GetIndividual(IndividualID)
        End Function

        Public Function GetIndividuals(FamilyID As Integer) As List(Of Model.Individual) Implements Model.IFamilyDataService.GetIndividuals
            Return Service.GetIndividuals(FamilyID)
        End Function

        Public Function GetParticipantComments(FamilyID As Integer, IndividualID As Integer, IsFosterChild As Boolean, IsChild As Boolean, CommentType As Model.ParticipantCommentType) As Dictionary(Of Model.ParticipantCommentType, List(Of Model.CommentThread)) Implements Model.IFamilyDataService.GetParticipantComments
            Return Service.GetParticipantComments(FamilyID, IndividualID, IsFosterChild, IsChild, CommentType)
        End Function

        Public Function GetParentGuardianCareTaker(ParentGuardianCareTakerID As Integer) As Model.ParentGuardianCareTaker Implements Model.IFamilyDataService.GetParentGuardianCareTaker
            Return Service.GetParentGuardianCareTaker(ParentGuardianCareTakerID)
        End Function

        Public Function GetProxy(ProxyID As Integer) As Model.Proxy Implements Model.IFamilyDataService.GetProxy
            Return Service.GetProxy(ProxyID)
        End Function

        Public Function GetScheduledAppointmentsForFamily(FamilyID As Integer) As List(Of Model.Appointment) Implements Model.IFamilyDataService.GetScheduledAppointmentsForFamily
            Return Service.GetScheduledAppointmentsForFamily(FamilyID)
        End Function

        Public Function GetApplicationsByIndividualID(IndividualID As Integer) As List(Of Model.Application) Implements Model.IFamilyDataService.GetApplicationsByIndividualID
            Return Service.GetApplicationsByIndividualID(IndividualID)
        End Function

        Public Function GetDietaryContactsByIndividualID(IndividualID As Integer) As List(Of Model.DietaryContact) Implements Model.IFamilyDataService.GetDietaryContactsByIndividualID
            Return Service.GetDietaryContactsByIndividualID(IndividualID)
        End Function

        Public Function SaveDietaryContact(Contact As Model.DietaryContact) As Integer Implements Model.IFamilyDataService.SaveDietaryContact
            Return Service.SaveDietaryContact(Contact)
        End Function

        Public Function GetAssessmentQuestions(Category As Model.WicCategory, DietaryAgeCategoryID As Integer) As List(Of Model.AssessmentQuestion) Implements Model.IFamilyDataService.GetAssessmentQuestions
            Return Service.GetAssessmentQuestions(Category, DietaryAgeCategoryID)
        End Function

        Public Function GetAllActiveAssessmentQuestions() As List(Of Model.AssessmentQuestion) Implements Model.IFamilyDataService.GetAllActiveAssessmentQuestions
            Return Service.GetAllActiveAssessmentQuestions()
        End Function

        Public Function GetParticipationsByFoodInstrumentID(FoodInstrumentID As Integer) As List(Of Model.Participation) Implements Model.IFamilyDataService.GetParticipationsByFoodInstrumentID
            Return Service.GetParticipationsByFoodInstrumentID(FoodInstrumentID)
        End Function

        Public Function GetParticipationCountByStateAgencyAndMonth(StateAgencyID As Integer, Month As Integer, Year As Integer) As Integer Implements Model.IFamilyDataService.GetParticipationCountByStateAgencyAndMonth
            Return Service.GetParticipationCountByStateAgencyAndMonth(StateAgencyID, Month, Year)
        End Function

        Public Function GetParticipationCountByStateMonthFoodClassifications(StateAgencyID As Integer, ParticipationMonthID As Integer, FoodClassificationIDs As List(Of Integer)) As Integer Implements Model.IFamilyDataService.GetParticipationCountByStateMonthFoodClassifications
            Return Service.GetParticipationCountByStateMonthFoodClassifications(StateAgencyID, ParticipationMonthID, FoodClassificationIDs)
        End Function

        Public Function GetParticipationMonth(ParticipationMonthID As Integer) As Model.ParticipationMonth Implements Model.IFamilyDataService.GetParticipationMonth
            Return Service.GetParticipationMonth(ParticipationMonthID)
        End Function

        Public Function GetZipCodesByStateIDs(StateIDs As List(Of Integer)) As List(Of Model.ZipCode) Implements Model.IFamilyDataService.GetZipCodesByStateIDs
            Return Service.GetZipCodesByStateIDs(StateIDs)
        End Function

        Public Function GetZipCodesByCodes(Codes As List(Of String)) As List(Of Model.ZipCode) Implements Model.IFamilyDataService.GetZipCodesByCodes
            Return Service.GetZipCodesByCodes(Codes)
        End Function

        Public Function GetRiskFactorAssignmentTypes() As List(Of Model.Lookup.RiskFactorAssignmentType) Implements Model.IFamilyDataService.GetRiskFactorAssignmentTypes
            Return Service.GetRiskFactorAssignmentTypes()
        End Function

        Public Function UpdateRiskCodeAndRiskAssignmentType(RiskCodeID As Integer, IsHighRisk As Boolean, IsActive As Boolean, RiskFactorAssignmentTypeID As Integer) As Boolean Implements Model.IFamilyDataService.UpdateRiskCodeAndRiskAssignmentType
            Return Service.UpdateRiskCodeAndRiskAssignmentType(RiskCodeID, IsHighRisk, IsActive, RiskFactorAssignmentTypeID)
        End Function

        Public Function GetListOfReferredOrganization(Latitude As Decimal?, Longitude As Decimal?, ClinicLatitude As Decimal?, ClinicLongitude As Decimal?, ProgramID As Integer?, Miles As Integer?, SearchType As String, CountyID As Integer?, ZipCode As String) As List(Of Model.Organization) Implements Model.IFamilyDataService.GetListOfReferredOrganization
            Return Service.GetListOfReferredOrganization(Latitude, Longitude, ClinicLatitude, ClinicLongitude, ProgramID, Miles, SearchType, CountyID, ZipCode)
        End Function

        Public Function GetReferralContactsByIndividualIDs(IndividualIDs As List(Of Integer)) As List(Of Model.ReferralContact) Implements Model.IFamilyDataService.GetReferralContactsByIndividualIDs
            Return Service.GetReferralContactsByIndividualIDs(IndividualIDs)
        End Function

        Public Function SaveReferralContacts(Contacts As List(Of Model.ReferralContact)) As Boolean Implements Model.IFamilyDataService.SaveReferralContacts
            Return Service.SaveReferralContacts(Contacts)
        End Function

        Public Function SaveReferralContactDetail(Detail As Model.ReferralContactDetail) As Integer Implements Model.IFamilyDataService.SaveReferralContactDetail
            Return Service.SaveReferralContactDetail(Detail)
        End Function

        Public Sub DeleteReferralContactDetail(ReferralContactDetailID As Integer) Implements Model.IFamilyDataService.DeleteReferralContactDetail
            Service.DeleteReferralContactDetail(ReferralContactDetailID)
        End Sub

    End Class

End Namespace
