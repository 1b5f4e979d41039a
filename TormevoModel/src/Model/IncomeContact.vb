Namespace Tormevo.Model
    ''' <summary>
    ''' Income Contact record, as the view models read it.
    ''' </summary>
    Public Class IncomeContact
        Inherits ModelBase
        Public Property AdjunctDetails As New List(Of AdjunctDetail)
        Public Property FamilyCount As Integer
        Public Property IsAdjunctEligible As Boolean?

        ''' <summary>Whether TotalIncome is within IncomeEligibleAmount; never for a family of no one.</summary>
        Public ReadOnly Property IsIncomeEligible As Boolean?
            Get
                Return FamilyCount > 0 AndAlso TotalIncome.Value <= IncomeEligibleAmount
            End Get
        End Property
        Public Property lkZeroIncomeReasonID As Integer?
        Public Property ScannedDocuments As List(Of ScannedDocument)
        Public Property ContactDate As Date

        ''' <summary>
        ''' The details' yearly sum: each detail's amount times its duration, and times its hours per week when
        ''' paid by the hour (income frequency 1). Read from the details as they stand, so it follows a detail
        ''' that the page edits after adding it.
        ''' </summary>
        Public ReadOnly Property TotalIncome As Decimal?
            Get
                Return IncomeDetails.Sum(Function(d) d.Amount * d.Duration * If(d.ctIncomeFrequencyID = 1, d.HoursPerWeek.GetValueOrDefault(), 1))
            End Get
        End Property

        ''' <summary>The period of TotalIncome: total income frequency 1, the year.</summary>
        Public ReadOnly Property TotalIncomeFrequency As Lookup.TotalIncomeFrequency
            Get
                Return Configuration.Current.TotalIncomeFrequencies.Single(Function(f) f.ID = 1)
            End Get
        End Property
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

        ''' <summary>
        ''' The yearly income guideline of a family of FamilyCount (0 for no one). A family larger than the
        ''' largest size listed adds, for each further member, what the last member listed added.
        ''' </summary>
        Public ReadOnly Property IncomeEligibleAmount As Decimal
            Get
                Dim guidelines = Configuration.Current.IncomeGuidelines.OrderBy(Function(g) g.FamilySize).ToList()
                Dim guideline = guidelines.LastOrDefault(Function(g) g.FamilySize <= FamilyCount)
                If FamilyCount < 1 OrElse guideline Is Nothing Then Return 0
                Dim last As Integer = guidelines.Count - 1
                If guideline IsNot guidelines(last) OrElse last = 0 Then Return guideline.Amount
                Dim before = guidelines(last - 1)
                Return guideline.Amount + (FamilyCount - guideline.FamilySize) * (guideline.Amount - before.Amount) / (guideline.FamilySize - before.FamilySize)
            End Get
        End Property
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
