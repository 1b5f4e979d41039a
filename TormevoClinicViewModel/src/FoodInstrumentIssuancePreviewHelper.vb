''' <summary>
''' One set of food instruments being prepared for a family member: its first and last days to use,
''' issue date, the names printed on it, and the food issuance aggregated for it.
''' </summary>
Public Class FoodInstrumentIssuancePreviewHelper

    Public Sub New()
    End Sub

    Public Sub New(FDTU As Date, LDTU As Date, IssueDate As Date, PrintName As String, FirstName As String, LastName As String)
        Me.FDTU = FDTU
        Me.LDTU = LDTU
        Me.IssueDate = IssueDate
        Me.PrintName = PrintName
        Me.FirstName = FirstName
        Me.LastName = LastName
    End Sub

    Public Property FDTU As Date
    Public Property LDTU As Date
    Public Property IssueDate As Date
    Public Property PrintName As String
    Public Property FirstName As String
    Public Property LastName As String
    Public Property ShowAggregation As Boolean = True
    Public Property FoodIssuanceAggregationList As New List(Of FoodIssuanceAggregationHelper)

    ''' <summary>The month's foods as prescribed, before the formula wizard takes the formulas it issues out of them.</summary>
    Private m_PrescribedFoodIssuanceList As New List(Of Model.FoodIssuanceAggregation)

    Public Sub CreateFoodIssuanceAggregationList(FoodIssuanceList As IEnumerable(Of Model.FoodIssuanceAggregation))
        m_PrescribedFoodIssuanceList = FoodIssuanceList.ToList()
        ResetInfantSpecialFormulas()
    End Sub

    ''' <summary>
    ''' The month's foods less the formulas the wizard issues on its own vouchers (subcategory and cans), in place of what it
    ''' took before (FoodIssuance.DeductFormulaWizardIssuance).
    ''' </summary>
    Public Sub OnFormulaWizardUpdate(IssuanceSummary As IEnumerable(Of Tuple(Of Model.FoodSubcategory, Integer)))
        FoodIssuanceAggregationList = Model.FoodIssuance.DeductFormulaWizardIssuance(m_PrescribedFoodIssuanceList, IssuanceSummary, FDTU, IssueDate).Select(Function(a) New FoodIssuanceAggregationHelper(a, FDTU, IssueDate)).ToList()
    End Sub

    ''' <summary>The month's foods as prescribed again, nothing taken by the wizard.</summary>
    Public Sub ResetInfantSpecialFormulas()
        FoodIssuanceAggregationList = m_PrescribedFoodIssuanceList.Select(Function(a) New FoodIssuanceAggregationHelper(a, FDTU, IssueDate)).ToList()
    End Sub
End Class
