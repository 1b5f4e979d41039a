' Builds, for one infant, a month-by-month table of formula cans for each food subcategory and
' keeps one child calculator per subcategory for display. Calculate runs a
' Model.FormulaCalculation and keeps the months with more than zero cans. It lays them out as
' title, header, month and total rows of FormulaDistributionHelper, then stores the rows under the
' subcategory ID through AddFormulaCalculation. Formulas and m_FormulaSubcatIDs are kept aligned
' by position, so the Add and Remove methods must always change both together. Show tells whether
' any table has rows with cans.
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Linq
Imports Tormevo.Common.ServiceClient
Imports Tormevo.Common.WebServices
Imports Tormevo.Framework
Imports Tormevo.Framework.ModelSystem
Imports Tormevo.Framework.ViewModel
Imports Tormevo.Model.AppUtils
Imports Tormevo.Model.Subsystem

Public Class InfantFormulaCalculator
    Inherits ViewModelBase

#Region "Member Variables"
    Private m_Infant As Model.Child
    Private m_InfantsCertification As Model.Certification
    Private m_FormulaDistributions As IList(Of FormulaDistributionHelper)
    ''' <summary>
    ''' Child calculators, one per subcategory. The item at each index belongs to the ID at the same
    ''' index in m_FormulaSubcatIDs.
    ''' </summary>
    Private m_Formulas As ThreadSafeObservableCollection(Of InfantFormulaCalculator)
    Private m_FormulaSubcatIDs As IList(Of Integer)
    Private m_Months As String() = {"Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec"}
    Private m_Show As Boolean
    Private m_FamilyIssuanceDay As Integer
    Private m_AgeInMonths As Integer
#End Region

#Region "Properties"

    Public Sub New(Infant As Model.Child, InfantsCertification As Model.Certification, FamilyIssuanceDay As Integer)
        m_Infant = Infant
        m_InfantsCertification = InfantsCertification
        m_FamilyIssuanceDay = FamilyIssuanceDay
        ' Zero means no age override. Calculate then derives the age from the date of birth.
        m_AgeInMonths = 0
    End Sub

    Public Property Formulas() As ThreadSafeObservableCollection(Of InfantFormulaCalculator)
        Get
            ' The collection is created lazily, so after ClearFormulas sets it to Nothing, the
            ' next read yields an empty collection.
            If m_Formulas Is Nothing Then
                m_Formulas = New ThreadSafeObservableCollection(Of InfantFormulaCalculator)
            End If
            Return m_Formulas
        End Get
        Set(ByVal value As ThreadSafeObservableCollection(Of InfantFormulaCalculator))
            m_Formulas = value
            RaisePropertyChanged("Formulas")

        End Set
    End Property

    Public Property FormulaDistributions() As IList(Of FormulaDistributionHelper)
        Get
            Return m_FormulaDistributions
        End Get
        Private Set(ByVal value As IList(Of FormulaDistributionHelper))
            m_FormulaDistributions = value
            RaisePropertyChanged("FormulaDistributions")
        End Set
    End Property

    Public WriteOnly Property AgeInMonths As Integer
        Set(ByVal value As Integer)
            m_AgeInMonths = value
        End Set
    End Property
    Public ReadOnly Property Infant() As Model.Child
        Get
            Return m_Infant
        End Get
    End Property
    Public ReadOnly Property Show() As Boolean
        Get
            Return m_Show
        End Get
    End Property
#End Region

    Public Sub Calculate(FoodSubCategory As Model.FoodSubcategory, PrescribedQuantity As Decimal, GivenFoodAgeCategory As Model.Lookup.FoodAgeCategory, GivenFormulaGivenAmount As Integer)

        'Determine the Age of the instance
        Dim AgeInMonths As Integer
        If m_AgeInMonths = 0 Then
            AgeInMonths = New Model.Age(m_Infant.DateOfBirth).AgeInMonths
        Else
            AgeInMonths = m_AgeInMonths
        End If

        Dim FormulaCalculation As Model.FormulaCalculation
        ' The overload that takes a food age category is used only when one is given.
        If IsNothing(GivenFoodAgeCategory) Then
            FormulaCalculation = New Model.FormulaCalculation(m_Infant, m_InfantsCertification, FoodSubCategory, PrescribedQuantity, GivenFormulaGivenAmount, AgeInMonths)
        Else
            FormulaCalculation = New Model.FormulaCalculation(m_Infant, m_InfantsCertification, FoodSubCategory, PrescribedQuantity, GivenFormulaGivenAmount, AgeInMonths, GivenFoodAgeCategory)
        End If

        If Not FormulaCalculation.FormulaDistributions Is Nothing Then

            'get Formula Distribution list with Months Formulas and Cans greater than 0
            Dim FormulaMonthList = From _Item In FormulaCalculation.FormulaDistributions Where _Item.CalculatedCans > 0
            Dim CalculationSummary As String
            CalculationSummary = FormulaCalculation.CalculationSummary

            m_FormulaDistributions = New List(Of FormulaDistributionHelper)()
            ' Count() runs the query. When no month has cans, the list stays empty and Show is set
            ' to False.
            If Not FormulaMonthList Is Nothing AndAlso FormulaMonthList.Count() <> 0 Then
                m_Show = True
                Dim NoOfCans = 0
                ' Row layout: index 0 is the title (style 1), index 1 the column header (style 2),
                ' then one style 3 row per month, then the Total row (style 2). For example,
                ' months with 3 and 4 cans give title, header, two month rows and a Total row
                ' showing 7.
                m_FormulaDistributions.Add(New FormulaDistributionHelper("", FoodSubCategory.ShortenedDescription + "  ", "", 0, 1))
                m_FormulaDistributions.Add(New FormulaDistributionHelper("Month", "Quantity", "# Cans", 0, 2))
                For Each Months In FormulaMonthList
                    ' The month label is the date of birth moved forward by the distribution's
                    ' month offset. For a birth in March and Month 2, the label is May in the
                    ' current culture's short month name.
                    Dim FoodDistributionMonth As Date = m_Infant.DateOfBirth.AddMonths(Months.Month)
                    m_FormulaDistributions.Add(New FormulaDistributionHelper(FoodDistributionMonth.ToString("MMM"), Model.FoodSubcategory.ConvertToString(False, Months.PrescribedQuantity), Months.CalculatedCans.ToString, Months.Month, 3))
                    NoOfCans += Months.CalculatedCans
                Next
                m_FormulaDistributions.Add(New FormulaDistributionHelper("Total", CalculationSummary, NoOfCans.ToString, 0, 2))

            Else
                m_Show = False
            End If
            ' An empty list is stored as well, so it replaces any earlier table for this
            ' subcategory.
            AddFormulaCalculation(FoodSubCategory.ID, m_FormulaDistributions)

            'if no row is visible check if any other formula is visible
            If m_Show = False Then
                ' Formulas was filled through its property in AddFormulaCalculation, so m_Formulas
                ' is not Nothing here. Index 3 is the second month row when there are two or more
                ' months, or the Total row when there is only one. Empty tables, including the one
                ' just stored, are skipped.
                For Each oFormula As InfantFormulaCalculator In m_Formulas
                    If (Not oFormula.m_FormulaDistributions Is Nothing) Then
                        If (oFormula.m_FormulaDistributions.Count > 0) Then
                            Dim nNoOfCans = CInt(oFormula.m_FormulaDistributions(3).NoofCans)
                            If (nNoOfCans > 0) Then
                                m_Show = True
                            End If
                        End If
                    End If

                Next
            End If
            ' The field was written directly rather than through the private setter, so the change
            ' is announced here.
            RaisePropertyChanged("FormulaDistributions")
        End If
    End Sub

    ''' <summary>
    ''' Adds or replaces an entry by subcategory ID. A new ID appends both a child calculator and
    ''' the ID, keeping the two lists aligned. A known ID only swaps that child's rows.
    ''' </summary>
    Private Sub AddFormulaCalculation(SubcatID As Integer, FormulaDistributions As IList(Of FormulaDistributionHelper))
        If m_FormulaSubcatIDs Is Nothing Then
            m_FormulaSubcatIDs = New List(Of Integer)
        End If

        'does SubcatID exist in list?
        Dim pos As Integer = m_FormulaSubcatIDs.IndexOf(SubcatID)
        If pos < 0 Then
            Dim Formula As New InfantFormulaCalculator(m_Infant, m_InfantsCertification, m_FamilyIssuanceDay)
            Formula.FormulaDistributions = FormulaDistributions
            Formulas.Add(Formula)
            m_FormulaSubcatIDs.Add(SubcatID)
        Else
            m_Formulas(pos).FormulaDistributions = FormulaDistributions
        End If
    End Sub

    ''' <summary>
    ''' Removes the entry at the same index from both lists. An unknown ID, or a calculator with no
    ''' IDs yet, does nothing.
    ''' </summary>
    Public Sub RemoveFormulaCalculation(SubcatID As Integer)
        If m_FormulaSubcatIDs Is Nothing Then Exit Sub

        'does SubcatID exist in list?
        Dim pos As Integer = m_FormulaSubcatIDs.IndexOf(SubcatID)
        If pos >= 0 Then
            m_FormulaSubcatIDs.RemoveAt(pos)
            Formulas.RemoveAt(pos)
        End If
    End Sub


    ''' <summary>
    ''' Setting Formulas to Nothing raises its change notification. The next read of Formulas
    ''' creates a new empty collection.
    ''' </summary>
    Public Sub ClearFormulas()
        m_FormulaSubcatIDs = Nothing
        Formulas = Nothing
    End Sub

End Class
''' <summary>
''' One display row of a distribution table. All values are text, MonthValue is 0 for non-month
''' rows, and DisplayFormatStyle is 1 for the title, 2 for the header and total, and 3 for month
''' rows.
''' </summary>
Public Class FormulaDistributionHelper
    Public Sub New(ByVal Month As String, Quantity As String, Cans As String, MonthV As Integer, DisplayFormatStyle As Integer)
        Me.Month = Month
        Me.PrescribedQuantity = Quantity
        Me.NoofCans = Cans
        Me.MonthValue = MonthV
        Me.DisplayFormatStyle = DisplayFormatStyle

    End Sub
    Public Property Month As String
    Public Property PrescribedQuantity As String
    Public Property NoofCans As String
    Public Property MonthValue As Integer
    Public Property DisplayFormatStyle As Integer

End Class
