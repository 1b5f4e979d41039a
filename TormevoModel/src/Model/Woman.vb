Namespace Tormevo.Model
    ''' <summary>
    ''' Woman record, as the view models read it.
    ''' </summary>
    Public Class Woman
        Inherits Individual

        Public Property WicCategory As WicCategory
        Public Property AliasName As String
        Public Property MaidenName As String
        Public Property Education As Lookup.EducationLevel
        Public Property MaritalStatus As Lookup.MaritalStatus
        Public Property IsRaceObserved As Boolean?
        Public Property CommentThreadID As Integer?
        Public Property EthnicityID As Integer?
        Public Property PhysicalPresenceExReason As Lookup.ExceptionReason
        Public Property EducationID As Integer?
        Public Property EmploymentStatus As Lookup.EmploymentStatus
        Public Property MaritalStatusID As Integer?
        Public Property IsImmunizationConsent As Boolean
        Public Property IsIncarceratedStatus As Boolean
        Public Property WicCategoryData As String
        Public Property EmploymentStatusID As Integer?
        Public Property Pregnancies As List(Of Pregnancy)

        ''' <summary>The woman of that individual ID; Nothing when it is no woman.</summary>
        Public Shared Function LoadWoman(IndividualID As Integer) As Woman
            Return TryCast(Family.GetIndividual(IndividualID), Woman)
        End Function

        ''' <summary>The woman's pregnancies as stored; an empty list when she has none or is not found.</summary>
        Public Shared Function GetAllPregnancies(IndividualID As Integer) As List(Of Pregnancy)
            Return If(LoadWoman(IndividualID)?.Pregnancies, New List(Of Pregnancy))
        End Function

        ''' <summary>All her pregnancies, past and current, as stored.</summary>
        Public Function GetPregnancyHistory() As List(Of Pregnancy)
            Return GetAllPregnancies(ID)
        End Function
        ''' <summary>Stores the woman's height and weight contact (new, or changed) and takes its ID.</summary>
        Public Sub SaveWomanAnthropometricContact(Contact As WomanAnthropometricContact)
            Contact.IndividualID = ID
            Contact.ID = DataServicesFactory.GetCertificationDataService().SaveWomanAnthropometricContact(Contact)
        End Sub

        ''' <summary>The woman's stored height and weight contacts, latest measurement first.</summary>
        Public Function GetAnthropometricContactHistoryForWoman() As List(Of WomanAnthropometricContactHistoryItem)
            Dim contacts = If(DataServicesFactory.GetCertificationDataService().GetWomanAnthropometricContacts(ID), New List(Of WomanAnthropometricContact))
            Return contacts.OrderByDescending(Function(c) c.MeasurementDate).ThenByDescending(Function(c) c.ID).Select(Function(c) New WomanAnthropometricContactHistoryItem With {
                .Contact = c, .CurrentAnthropometricContact = c, .MeasurementDate = c.MeasurementDate, .ContactDate = c.ContactDate,
                .WeightInGrams = If(c.Weight Is Nothing, 0D, c.Weight.TotalWeightInGrams), .HeightInCentimeters = If(c.Height Is Nothing, 0D, c.Height.TotalCentimeters)}).ToList()
        End Function

        ''' <summary>Deletes the woman's stored height and weight contact of that ID.</summary>
        Public Sub DeleteAnthropometricContactHistoryItem(ContactID As Integer)
            DataServicesFactory.GetCertificationDataService().DeleteWomanAnthropometricContact(ContactID)
            ' Her loaded and cached application let go of it too, as the stored one does.
            Cache.Remove(GetType(Application), ID)
            If Application IsNot Nothing AndAlso Application.AnthropometricContactID = ContactID Then
                Application.AnthropometricContactID = 0
                Application.AnthropometricContact = Nothing
            End If
        End Sub

        ''' <summary>Copies every value of this woman onto the other (lists and linked records are shared).</summary>
        Public Sub CopyValuesTo(Target As Woman)
            For Each [property] In GetType(Woman).GetProperties().Where(Function(p) p.CanRead AndAlso p.CanWrite AndAlso p.GetIndexParameters().Length = 0)
                [property].SetValue(Target, [property].GetValue(Me))
            Next
        End Sub

        ''' <summary>Stores the woman's demographic details (a new woman takes the ID she was stored under); True when stored.</summary>
        Public Function UpdateWoman() As Boolean
            If Education IsNot Nothing Then EducationID = Education.ID
            If PhysicalPresenceExReason IsNot Nothing Then PhysicalPresencelkExceptionReasonID = PhysicalPresenceExReason.ID
            ID = DataServicesFactory.GetFamilyDataservice().SaveIndividual(Me)
            Return ID > 0
        End Function

        ''' <summary>The stored women with a pregnancy delivered on that date that has an outcome not linked to a child.</summary>
        Public Shared Function GetAllWomanWithPregnancyOutcomesOnDeliveryDateWithNoChildren(DeliveryDate As Date) As List(Of Woman)
            Return If(DataServicesFactory.GetFamilyDataservice().GetWomenWithUnlinkedPregnancyOutcomes(DeliveryDate), New List(Of Woman))
        End Function

        ''' <summary>
        ''' True when the woman was once certified on the presumptive risk factor: one of her risk
        ''' contacts that a certification used holds it.
        ''' </summary>
        Public Function WasEverPresumptivelyCertified() As Boolean
            Return RiskContact.GetRiskContactHistory(ID).Any(Function(h) h.Item1.IsLockedAfterCertification AndAlso h.Item1.RiskContactDetails IsNot Nothing AndAlso
                h.Item1.RiskContactDetails.Any(Function(d) d.RiskFactor IsNot Nothing AndAlso d.RiskFactor.IsPresumptive))
        End Function

    End Class
End Namespace
