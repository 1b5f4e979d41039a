Namespace Tormevo.Model
    ''' <summary>
    ''' Income Contact record, as the view models read it.
    ''' </summary>
    Public Class IncomeContact
        Inherits ModelBase
        Public Property AdjunctDetails As New List(Of AdjunctDetail)
        Public Property FamilyCount As Integer
        Public Property IsAdjunctEligible As Boolean?
        Public Property IsIncomeEligible As Boolean?
        Public Property lkZeroIncomeReasonID As Integer?
        Public Property ScannedDocuments As List(Of ScannedDocument)
        Public Property ContactDate As Date
        Public Property TotalIncome As Decimal?
        Public Property TotalIncomeFrequency As Lookup.TotalIncomeFrequency
        Public Property IncomeDetails As New List(Of IncomeDetail)

        ''' <summary>Adds a detail row of the family's income.</summary>
        Public Sub AddIncomeDetail(Detail As IncomeDetail)
            IncomeDetails.Add(Detail)
        End Sub

        ''' <summary>Drops a detail row of the family's income.</summary>
        Public Sub RemoveIncomeDetail(Detail As IncomeDetail)
            IncomeDetails.Remove(Detail)
        End Sub
        Public Property IsFamilyEligible As Boolean
        Public Property FamilyIncomeProofVerified As String
        Public Property IncomeEligibleAmount As Decimal
        Public Property ContactStaffAppUser As AppUser
        ''' <summary>Every adjunct program (Medicaid, SNAP, ...) as stored.</summary>
        Public Shared Function GetAdjunctPrograms() As List(Of AdjunctProgram)
            Return If(DataServicesFactory.GetCertificationDataService().GetAdjunctPrograms(), New List(Of AdjunctProgram))
        End Function

        ''' <summary>
        ''' The individual's WIC category changed to NewCategory: the adjunct participations recorded
        ''' for the individual no longer prove the family's eligibility and are taken out, and the
        ''' adjunct eligibility is set from the remaining eligible ones. True when the contact then
        ''' proves no eligibility at all (neither adjunct nor income), so a new one must be taken.
        ''' </summary>
        Public Function ReCalculateIncomeOnWICCategoryChange(IndividualID As Integer, NewCategory As WicCategory) As Boolean
            AdjunctDetails.RemoveAll(Function(d) d.IndividualID = IndividualID)
            IsAdjunctEligible = AdjunctDetails.Any(Function(d) d.IsEligible)
            Return Not IsAdjunctEligible.Value AndAlso Not IsIncomeEligible.GetValueOrDefault()
        End Function

    End Class
End Namespace
