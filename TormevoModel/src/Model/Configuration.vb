Namespace Tormevo.Model

    ''' <summary>
    ''' The lookup lists the screens fill their choices from, loaded once per session.
    ''' </summary>
    Public Class Configuration

        ''' <summary>
        ''' The configuration of this session; Nothing until it has been loaded.
        ''' </summary>
        Public Shared Property Current As Configuration

        Public Property AddressStates As IList(Of Lookup.State)
        Public Property AlgorithmDomains As IList(Of Lookup.AlgorithmDomain)
        Public Property AlgorithmFunctions As IList(Of Lookup.AlgorithmFunction)
        Public Property AlgorithmOperators As IList(Of Lookup.AlgorithmOperator)
        Public Property AlgorithmPlaceholders As IList(Of Lookup.AlgorithmPlaceholder)
        Public Property AlternateFundingSources As IList(Of Lookup.AlternateFundingSource)
        Public Property AppUserTypes As IList(Of Lookup.AppUserType)
        Public Property BreastfeedingTopics As IList(Of Lookup.BreastfeedingTopic)
        Public Property CarePlanGoalOutcomes As IList(Of Lookup.CarePlanGoalOutcome)
        Public Property CheckPositions As IList(Of Lookup.CheckPosition)
        Public Property EncumbranceMethod As IList(Of EncumbranceMethod)
        Public Property Ethnicities As IList(Of Lookup.Ethnicity)
        Public Property ExpenseRevenueCategories As IList(Of Lookup.ExpenseRevenueCategory)
        Public Property FIOverridePaymentReasons As IList(Of Lookup.FIOverridePaymentReason)
        Public Property FoodAgeCategories As IList(Of Lookup.FoodAgeCategory)
        Public Property FoodDistributionRules As IList(Of Lookup.FoodDistributionRule)
        Public Property FundConversionTypes As IList(Of Lookup.FundConversionType)
        Public Property GrantTypes As IList(Of Lookup.GrantType)
        Public Property IdentityDocuments As IList(Of Lookup.IdentityDocument)
        Public Property InappropriateNutritionPractices As IList(Of Lookup.InappropriateNutritionPractice)
        Public Property IncomeProofs As IList(Of Lookup.IncomeProof)
        Public Property LaborMedications As IList(Of Lookup.LaborMedication)
        Public Property LengthWeightReferralSources As IList(Of Lookup.LengthWeightReferralSource)
        Public Property ManufacturerTypes As IList(Of Lookup.ManufacturerType)
        Public Property MedicalHomes As IList(Of Lookup.MedicalHome)
        Public Property PreferredMethodsOfContact As IList(Of Lookup.PreferredMethodOfContact)
        Public Property PriorityLevels As IList(Of Lookup.PriorityLevel)
        Public Property QuestionTypes As IList(Of Lookup.QuestionType)
        Public Property Races As IList(Of Lookup.Race)
        Public Property SpecialNeeds As IList(Of Lookup.SpecialNeed)
        Public Property StaffEducationStatuses As IList(Of Lookup.StaffEducationStatus)
        Public Property SystemAlerts As IList(Of SystemAlert)
        Public Property TrainingEventTypes As IList(Of Lookup.TrainingEventType)
        Public Property VendorAuthorizationStatuses As IList(Of Lookup.VendorAuthorizationStatus)
        Public Property VendorHighRiskReasons As IList(Of Lookup.VendorHighRiskReason)
        Public Property VendorStoreTypes As IList(Of Lookup.VendorStoreType)
        Public Property VendorTerminationReasons As IList(Of Lookup.VendorTerminationReason)
        Public Property ViolationTypes As IList(Of Lookup.ViolationType)
        Public Property WICCategories As IList(Of Lookup.WICCategory)
        Public Property WaitListRemovalReasons As IList(Of Lookup.WaitListRemovalReason)

    End Class

End Namespace
