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

    ''' <summary>The infant special formulas the formula wizard added, kept apart so they can be reset.</summary>
    Private ReadOnly m_InfantSpecialFormulas As New List(Of FoodIssuanceAggregationHelper)

    Public Sub CreateFoodIssuanceAggregationList(FoodIssuanceList As IEnumerable(Of Model.FoodIssuanceAggregation))
        FoodIssuanceAggregationList = FoodIssuanceList.Select(Function(a) New FoodIssuanceAggregationHelper(a, FDTU, IssueDate)).ToList()
    End Sub

    ''' <summary>Shows the formulas the wizard issues (subcategory and cans) in place of the ones it issued before.</summary>
    Public Sub OnFormulaWizardUpdate(IssuanceSummary As IEnumerable(Of Tuple(Of Model.FoodSubcategory, Integer)))
        ResetInfantSpecialFormulas()
        For Each issued In IssuanceSummary
            Dim ounces = issued.Item1.ConvertToOunces(issued.Item2, FDTU, IssueDate)
            Dim helper As New FoodIssuanceAggregationHelper(New Model.FoodIssuanceAggregation With {.FoodSubCategory = issued.Item1, .Quantity = CInt(ounces)}, FDTU, IssueDate)
            m_InfantSpecialFormulas.Add(helper)
            FoodIssuanceAggregationList.Add(helper)
        Next
    End Sub

    Public Sub ResetInfantSpecialFormulas()
        For Each helper In m_InfantSpecialFormulas
            FoodIssuanceAggregationList.Remove(helper)
        Next
        m_InfantSpecialFormulas.Clear()
    End Sub
End Class
