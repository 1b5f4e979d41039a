''' <summary>
''' Issuance of formula from the formula warehouse, as part of the formula wizard.
''' </summary>
Public Class FormulaWarehouseIssuance
    Inherits ViewModelBase

    Public Event OnFormulaIssuedQuantityChanged()

    ''' <summary>One formula the warehouse can send, with the quantity asked for each month.</summary>
    Public Class WarehouseFormulaSelectionHelper : Inherits ViewModelBase
        Public Property FoodSubcategory As Model.FoodSubcategory
        Public Property MonthlyFormulaSelections As New List(Of WarehouseFormulaSelectionByMonthHelper)
    End Class

    ''' <summary>The cans of one formula asked of the warehouse for one month, with the cans of it prescribed that month.</summary>
    Public Class WarehouseFormulaSelectionByMonthHelper : Inherits ViewModelBase
        Private m_Requested As Integer

        Public Property ParticipationMonthHeader As String
        Public Property PrescribedQuantity As Integer

        Public Property Requested As Integer
            Get
                Return m_Requested
            End Get
            Set(value As Integer)
                m_Requested = value
                RaisePropertyChanged("Requested")
                RaisePropertyChanged("RequestedQuantityDisplayValue")
            End Set
        End Property

        ''' <summary>Requested as the user types it; text that is not a whole number counts as 0.</summary>
        Public Property RequestedQuantityDisplayValue As String
            Get
                Return m_Requested.ToString()
            End Get
            Set(value As String)
                Dim parsed As Integer
                Requested = If(Integer.TryParse(value, parsed), parsed, 0)
            End Set
        End Property
    End Class

    Private ReadOnly m_Family As Model.Family
    Private ReadOnly m_FormulaWizardSummary As FormulaWizardSummary
    Private ReadOnly m_IssuanceSummary As New List(Of List(Of Tuple(Of Model.FoodSubcategory, Integer)))

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>One selection per prescribed formula, with a month selection for each month of the wizard, in order.</summary>
    Public Sub New(Family As Model.Family, FormulaWizardSummary As FormulaWizardSummary, MonthlyFormulaPrescriptions As IList(Of FormulaWizardHelper))
        MyBase.New()
        m_Family = Family
        Dim subcategories = MonthlyFormulaPrescriptions.Where(Function(m) m.PrescribedFormulas IsNot Nothing).SelectMany(Function(m) m.PrescribedFormulas).Select(Function(p) p.Item1).
            GroupBy(Function(s) s.ID).Select(Function(g) g.First())
        For Each subcategory In subcategories
            Dim helper As New WarehouseFormulaSelectionHelper With {.FoodSubcategory = subcategory}
            For Each prescription In MonthlyFormulaPrescriptions
                ' A month without formula prescribes none, so it takes no cans.
                Dim byMonth As New WarehouseFormulaSelectionByMonthHelper With {.ParticipationMonthHeader = prescription.ParticipationMonthHeader,
                    .PrescribedQuantity = If(prescription.PrescribedFormulas Is Nothing, 0, prescription.PrescribedFormulas.Where(Function(p) p.Item1.ID = subcategory.ID).Sum(Function(p) p.Item2))}
                AddHandler byMonth.PropertyChanged, Sub(s, e)
                                                        If e.PropertyName <> "Requested" Then Return
                                                        RecalculateSummary()
                                                        PageIsDirty = True
                                                    End Sub
                helper.MonthlyFormulaSelections.Add(byMonth)
            Next
            Formulas.Add(helper)
        Next
        RecalculateSummary()
        ' Set only now: the summary's handler reads the wizard's FormulaWarehouseIssuance, which is not assigned
        ' until this constructor has ended.
        m_FormulaWizardSummary = FormulaWizardSummary
    End Sub

    Public Property Formulas As New List(Of WarehouseFormulaSelectionHelper)

    ''' <summary>For each month, the formulas asked of the warehouse with their cans.</summary>
    Public ReadOnly Property IssuanceSummary As List(Of List(Of Tuple(Of Model.FoodSubcategory, Integer)))
        Get
            Return m_IssuanceSummary
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds the months' cans and gives the first month's cans of each formula to the wizard's summary, beside the
    ''' local ones. The errors of the cans asked before are dropped; the wizard checks again while this page shows.
    ''' </summary>
    Public Sub RecalculateSummary()
        ClearAllValidationErrors()
        m_IssuanceSummary.Clear()
        Dim months = If(Formulas.Count = 0, 0, Formulas.Max(Function(f) f.MonthlyFormulaSelections.Count))
        For i = 0 To months - 1
            Dim index = i
            m_IssuanceSummary.Add(Formulas.Where(Function(f) f.MonthlyFormulaSelections.Count > index AndAlso f.MonthlyFormulaSelections(index).Requested > 0).
                Select(Function(f) Tuple.Create(f.FoodSubcategory, f.MonthlyFormulaSelections(index).Requested)).ToList())
        Next
        If m_FormulaWizardSummary IsNot Nothing AndAlso m_IssuanceSummary.Count <> 0 Then
            For Each f In Formulas
                m_FormulaWizardSummary.UpdateFormulaWarehouseIssued(f.FoodSubcategory.ID, m_IssuanceSummary(0).Where(Function(t) t.Item1.ID = f.FoodSubcategory.ID).Sum(Function(t) t.Item2))
            Next
        End If
        RaisePropertyChanged("IssuanceSummary")
        RaiseEvent OnFormulaIssuedQuantityChanged()
    End Sub

    ''' <summary>Refuses a month's cans of a formula above that month's prescription of it.</summary>
    Public Overrides Sub CheckPreSaveValidation()
        ClearAllValidationErrors()
        For Each f In Formulas
            For Each byMonth In f.MonthlyFormulaSelections.Where(Function(m) m.Requested > m.PrescribedQuantity)
                AddValidationError("Requested", String.Format(StringTable.Food.FoodInstrument.ValidationErrorMessages.RequestedQuantityGreaterThanPrescribed, byMonth.ParticipationMonthHeader, f.FoodSubcategory.Description), MessageType.Erratum)
            Next
        Next
    End Sub

    Public Sub RefreshDisplay()
        RaisePropertyChanged("Formulas")
        RaisePropertyChanged("IssuanceSummary")
    End Sub

    ''' <summary>The warehouse order for the formula of the voucher, for the family (one order a voucher).</summary>
    Public Function CreateFormulaOrder(FoodInstrument As Model.FoodInstrument, FamilyID As Integer) As Model.FormulaOrder
        Return New Model.FormulaOrder(FoodInstrument, FamilyID)
    End Function
End Class
