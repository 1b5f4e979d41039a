' Tracks, for each formula subcategory, the prescribed quantity and how much has been issued from
' local inventory and from the formula warehouse. The constructor builds one
' FormulaWizardSummaryHelper row for each subcategory and quantity pair. The two Update methods
' find a row by subcategory ID, overwrite one issued part and raise
' OnFormulaIssuedQuantityChanged. Each row works out TotalIssued and Remaining from its parts, and
' IssuanceSummary reads those totals back out as pairs.
Imports Microsoft.VisualBasic
Imports System
Public Class FormulaWizardSummary
#Region "Public properties"

    ''' <summary>
    ''' Fires when the issued quantity of a formula is updated.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event OnFormulaIssuedQuantityChanged()

#End Region

#Region "Private variables"

    ''' <summary>
    ''' Created on first read of Formulas, so callers, including the constructor loop, never see
    ''' Nothing.
    ''' </summary>
    Private m_Formulas As IList(Of FormulaWizardSummaryHelper)
    Private m_IsOnReturnFormula As Boolean

#End Region

#Region "Constructor(s)"

    ''' <summary>
    ''' Each tuple's integer becomes the row's TotalPrescribed. Rows keep the input order, and an
    ''' empty list gives an empty summary.
    ''' </summary>
    Public Sub New(ByVal Formulas As IList(Of Tuple(Of Tormevo.Model.FoodSubcategory, Integer)), IsOnReturnFormula As Boolean)
        For Each F In Formulas
            Me.Formulas.Add(New FormulaWizardSummaryHelper(F.Item1, F.Item2))
        Next
        m_IsOnReturnFormula = IsOnReturnFormula
    End Sub

#End Region

#Region "Public methods"

    ''' <summary>
    ''' Replaces the local inventory amount rather than adding to it: calling with 2 and then 3
    ''' leaves 3. Only the first row with the ID is changed, and an unknown ID changes nothing and
    ''' raises no event.
    ''' </summary>
    Public Sub UpdateLocalInventoryIssued(ByVal FoodSubCategoryID As Integer, ByVal Quantity As Integer)
        Dim Formula As FormulaWizardSummaryHelper = (From _Item In Me.Formulas _
                                    Where _Item.FoodSubcategory.ID = FoodSubCategoryID).FirstOrDefault()
        If Formula IsNot Nothing Then
            Formula.LocalInventoryIssued = Quantity
            RaiseEvent OnFormulaIssuedQuantityChanged()
        End If
    End Sub

    ''' <summary>
    ''' Uses the same lookup as UpdateLocalInventoryIssued but sets the warehouse part. The event
    ''' fires even when the new value equals the old one.
    ''' </summary>
    Public Sub UpdateFormulaWarehouseIssued(ByVal FoodSubCategoryID As Integer, ByVal Quantity As Integer)
        Dim Formula As FormulaWizardSummaryHelper = (From _Item In Me.Formulas _
                                    Where _Item.FoodSubcategory.ID = FoodSubCategoryID).FirstOrDefault()
        If Formula IsNot Nothing Then
            Formula.FormulaWarehouseIssued = Quantity
            RaiseEvent OnFormulaIssuedQuantityChanged()
        End If
    End Sub

#End Region

#Region "Public properties"

    Public ReadOnly Property Formulas As IList(Of FormulaWizardSummaryHelper)
        Get
            If m_Formulas Is Nothing Then
                m_Formulas = New List(Of FormulaWizardSummaryHelper)
            End If

            Return m_Formulas
        End Get
    End Property

    ''' <summary>
    ''' Built fresh on each read, so it reflects the latest issued amounts. Each pair holds a
    ''' subcategory and its local plus warehouse total.
    ''' </summary>
    Public ReadOnly Property IssuanceSummary() As IList(Of Tuple(Of Tormevo.Model.FoodSubcategory, Integer))
        Get
            Dim Result As New List(Of Tuple(Of Tormevo.Model.FoodSubcategory, Integer))
            For Each Formula As FormulaWizardSummaryHelper In Me.Formulas
                Result.Add(New Tuple(Of Tormevo.Model.FoodSubcategory, Integer)(Formula.FoodSubcategory, Formula.TotalIssued))
            Next
            Return Result
        End Get
    End Property

    ''' <summary>
    ''' The header shown over the TotalPrescribed figures, which the constructor filled from the
    ''' caller's quantities.
    ''' </summary>
    Public ReadOnly Property AvailableLabel As String
        Get
            If m_IsOnReturnFormula Then
                Return "# Available"
            Else
                Return "# Prescribed"
            End If

        End Get
    End Property

#End Region

#Region "Helper classes"

    ''' <summary>
    ''' Keeps up with the formulas.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class FormulaWizardSummaryHelper
        Inherits ViewModelBase

        Private m_FoodSubCategory As Tormevo.Model.FoodSubcategory
        Private m_LocalInventoryIssued As Integer
        Private m_FormulaWarehouseIssued As Integer

        Public Sub New(ByVal FoodSubCategory As Tormevo.Model.FoodSubcategory, ByVal PrescribedQuantity As Integer)
            m_FoodSubCategory = FoodSubCategory
            Me.TotalPrescribed = PrescribedQuantity
        End Sub

        Public ReadOnly Property FoodSubcategory() As Tormevo.Model.FoodSubcategory
            Get
                Return m_FoodSubCategory
            End Get
        End Property

        Public ReadOnly Property FormulaName() As String
            Get
                Return Me.m_FoodSubCategory.Description
            End Get
        End Property

        Public Property LocalInventoryIssued As Integer
            Get
                Return m_LocalInventoryIssued
            End Get
            Set(ByVal value As Integer)
                m_LocalInventoryIssued = value
                ' TotalIssued and Remaining are computed, so they are notified here too for
                ' bindings to re-read them.
                RaisePropertyChanged("LocalInventoryIssued", "TotalIssued", "Remaining")
            End Set
        End Property

        Public Property FormulaWarehouseIssued As Integer
            Get
                Return m_FormulaWarehouseIssued
            End Get
            Set(ByVal value As Integer)
                m_FormulaWarehouseIssued = value
                RaisePropertyChanged("FormulaWarehouseIssued", "TotalIssued", "Remaining")
            End Set
        End Property

        ''' <summary>
        ''' For example, 2 from local inventory and 3 from the warehouse give 5.
        ''' </summary>
        Public ReadOnly Property TotalIssued As Integer
            Get
                Return Me.LocalInventoryIssued + Me.FormulaWarehouseIssued
            End Get
        End Property

        Public Property TotalPrescribed As Integer

        ''' <summary>
        ''' With 6 prescribed and 5 issued this is 1; issuing 8 gives -2, because no bound is
        ''' applied.
        ''' </summary>
        Public ReadOnly Property Remaining As Integer
            Get
                Return Me.TotalPrescribed - Me.TotalIssued
            End Get
        End Property

    End Class

#End Region

End Class
