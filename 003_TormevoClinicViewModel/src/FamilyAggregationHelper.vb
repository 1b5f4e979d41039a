''' <summary>
''' The food issuance of one family group (a parent or guardian and the members issued with them) on the prepare food instruments screen.
''' </summary>
Public Class FamilyAggregationHelper
    Inherits ViewModelBase

    Public Event OnFamilyAggregationUpdate(ByVal KeepWizard As Boolean)
        Public Property FoodIssuanceMembers As List(Of FoodInstrumentIssuanceHelper)

        Public Property ExpiredMedicalDocumentationHeader As String

        Public Property ExpiredMedicalDocumentationMessage As String

        Public Property FosterChildName As String

        Public Property FosterChildFirstName As String

        Public Property PreparedFoodInstruments As List(Of FoodInstrumentIssuancePreviewHelper)

        Public Property StartIssuanceMonthIndex As Integer

        Public Property EndIssuanceMonthIndex As Integer

        Public Property IsAttended As Boolean

        Public Property IsSelected As Boolean

        Public Property PreparedFoodInstrumentsAfterDistribution As Object

        Public Property OnFormulaWizardUpdate As Object

        Public Property ParticipantRelationships As List(Of Object)

        Public Property ShowFourthMonthOfIssuance As Boolean

        Public Property AllowFourthMonthOfIssuance As Boolean

        Public Property WarningOrRestrictionMessage As String

        Public Property WarningOrRestrictionHeader As String

        Public Property IsFosterChild As Boolean
End Class
