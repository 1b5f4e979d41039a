' Wraps one food instrument detail record for display and exposes its quantity, subcategory and
' IDs. The subcategory is loaded from the cache on first read and kept after that. The quantity
' text and the description both depend on that subcategory, and the quantity text also uses the
' FDTU and issue dates given to the constructor. Setting the subcategory writes its ID back into
' the wrapped record.
Imports Tormevo.Model

Public Class FoodInstrumentDetailVM
    Inherits ViewModelBase

    Private m_FIDetail As FoodInstrumentDetail
    Private m_FDTU As Date
    Private m_IssueDate As Date
    Private m_FoodSubCategory As FoodSubcategory

    Public Sub New(ByVal FIDetail As FoodInstrumentDetail, ByVal FDTU As Date, ByVal IssueDate As Date)
        m_FIDetail = FIDetail
        m_FDTU = FDTU
        m_IssueDate = IssueDate
    End Sub

    Public Property FoodSubcategory As FoodSubcategory
        Get
            ' The cache is searched only while nothing is held and the ID is positive. With an ID
            ' of zero or less the property stays Nothing, so QuantityString falls back to the
            ' plain number; a lookup that finds nothing is tried again on each later read.
            If m_FoodSubCategory Is Nothing And m_FIDetail.FoodSubcategoryID > 0 Then
                m_FoodSubCategory = Cache.RetrieveFromList(Of FoodSubcategory)(0, m_FIDetail.FoodSubcategoryID)
            End If
            Return m_FoodSubCategory
        End Get
        Set(value As FoodSubcategory)
            m_FoodSubCategory = value
            ' Keeps the wrapped record's ID in step with the chosen subcategory, so
            ' FoodSubcategoryID reports the new choice.
            m_FIDetail.FoodSubcategoryID = value.ID
        End Set
    End Property

    Public ReadOnly Property QuantityString As String
        Get
            If FoodSubcategory IsNot Nothing Then
                Return FoodSubcategory.GetQuantityStringbyCategoryCode(Me.Quantity, m_FDTU, m_IssueDate).ToString
            Else
                Return Me.Quantity.ToString
            End If
        End Get
    End Property

    ''' <summary>The unit of QuantityString (a can for formula); empty without a subcategory.</summary>
    Public ReadOnly Property UnitOfMeasure As String
        Get
            Return If(FoodSubcategory Is Nothing, String.Empty, FoodSubcategory.GetUnitOfMeasureByCategoryCode)
        End Get
    End Property

    Public ReadOnly Property FoodSubCategoryDescription As String
        Get
            ' Unlike QuantityString, this reads FoodSubcategory with no Nothing check, so it needs
            ' a positive subcategory ID or an assigned subcategory.
            If IsOrOptionSelected Then
                Return FoodSubcategory.DescriptionWithOptionalFoodSubcategory
            Else
                Return FoodSubcategory.Description
            End If
        End Get
    End Property

    Public ReadOnly Property Quantity As Decimal
        Get
            Return m_FIDetail.Quantity
        End Get
    End Property

    Public ReadOnly Property FoodSubcategoryID As Integer
        Get
            Return m_FIDetail.FoodSubcategoryID
        End Get
    End Property

    Public ReadOnly Property FoodInstrumentID As Integer
        Get
            Return m_FIDetail.FoodInstrumentID
        End Get
    End Property

    Public ReadOnly Property IsOrOptionSelected As Nullable(Of Boolean)
        Get
            ' A missing flag is reported as False, so this Nullable property never returns
            ' Nothing.
            If m_FIDetail.IsOrOptionSelected.HasValue Then
                Return m_FIDetail.IsOrOptionSelected
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property AlternateFundingSourceID As Nullable(Of Integer)
        Get
            Return m_FIDetail.AlternateFundingSourceID
        End Get
    End Property


End Class
