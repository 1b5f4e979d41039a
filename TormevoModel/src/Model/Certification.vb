Namespace Tormevo.Model

    ''' <summary>
    ''' Certification record, as the view models read it.
    ''' </summary>
    Public Class Certification
        Inherits ModelBase

        Public Property CertificationSignatureID As Integer?
        Public Property EndDate As Date
        Public Property IncomeContact As IncomeContact
        Public Property Individual As Individual
        Public Property IsHighRisk As Boolean
        Public Property MissingDocuments As String
        Public Property PriorityLevel As Lookup.PriorityLevel
        Public Property StartDate As Date
        Public Property TemporaryEndDate As Date?
        Public Property TheEffectiveEndDate As Date
        Public Property WicCategory As Lookup.WICCategory
        Public Property ctPriorityLevelID As Integer
        Public Property ctWICCategoryID As Integer
        Public Property IndividualID As Integer
        Public Property IsOnWaitList As Boolean
        Public Property IsActive As Boolean
        Public Property UpdatedEndDate As Date?

        ''' <summary>The individual's certifications of that category; with AsOf, only those running on that day.</summary>
        Public Shared Function GetCertificationsByIndividual(IndividualID As Integer, Category As WicCategory, AsOf As Date?) As List(Of Certification)
            Return DataServicesFactory.GetCertificationDataService().GetCertificationsByIndividualID(IndividualID).
                Where(Function(c) c.ctWICCategoryID = CInt(Category) AndAlso (Not AsOf.HasValue OrElse (c.StartDate.Date <= AsOf.Value.Date AndAlso AsOf.Value.Date <= c.EndDate.Date))).ToList()
        End Function

        ''' <summary>Ends the certification today (used when a new one of another category starts).</summary>
        Public Shared Sub EndCurrentCertification(CertificationID As Integer)
            Dim svc As ICertificationDataService = DataServicesFactory.GetCertificationDataService()
            Dim certification As Certification = svc.GetCertification(CertificationID)
            If certification Is Nothing Then Return
            certification.EndDate = Date.Today
            svc.SaveCertification(certification)
        End Sub

        Public Shared Function GetCertificationTermination(CertificationID As Integer) As CertificationTermination
            Return DataServicesFactory.GetCertificationDataService().GetCertificationTermination(CertificationID)
        End Function

        ''' <summary>The pregnancy the certification was made for (women only).</summary>
        Public Property PregnancyID As Integer?

        ''' <summary>The individual's certifications as history rows, latest start first.</summary>
        Public Shared Function GetCertificationHistory(IndividualID As Integer) As List(Of CertificationHistoryItem)
            Dim certifications = If(DataServicesFactory.GetCertificationDataService().GetCertificationsByIndividualID(IndividualID), New List(Of Certification))
            Return certifications.OrderByDescending(Function(c) c.StartDate).Select(Function(c) New CertificationHistoryItem With {
                .CertificationID = c.ID, .StartDate = c.StartDate, .EndDate = c.EndDate, .WicCategory = CType(c.ctWICCategoryID, WicCategory), .IsHighRisk = c.IsHighRisk, .PriorityLevelID = c.ctPriorityLevelID}).ToList()
        End Function


        ''' <summary>The Update Data Item change of that ID; Nothing when there is none.</summary>
        Public Shared Function GetUpdateDataItemAuditByID(ID As Integer) As UpdateDataItemAudit
            Return DataServicesFactory.GetCertificationDataService().GetUpdateDataItemAuditByID(ID)
        End Function
    End Class

End Namespace
