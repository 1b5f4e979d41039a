' Wraps one food subcategory as a row holding the editable minimum-inventory values for it:
' quantity, variety comment, price-survey flags, UPC and package details. Most setters raise
' property-change notifications and set PageIsDirty on RootViewModel, so that view model must be
' assigned, through the two-argument constructor or the property, before those setters run. The
' variety fields and the two price-survey flags keep each other consistent inside their setters,
' and a Quantity change also raises GridNeedsUpdate.
Imports System.Windows
Imports Tormevo.Model
Imports Tormevo.Framework.ViewModels
Public Class MinimumInventoryFoodSubcategoryTreeNodeDefinition
    Inherits ViewModelBase

    ''' <summary>
    ''' Raised only from the Quantity setter, so listeners can refresh the grid after a quantity
    ''' edit.
    ''' </summary>
    Public Event GridNeedsUpdate()

    ''' <summary>
    ''' Leaves RootViewModel and the subcategory model as Nothing, so FoodSubcategoryId and the
    ''' notifying setters cannot be used until both are supplied.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' GivenViewModel is the page-level view model whose PageIsDirty flag every notifying setter
    ''' sets.
    ''' </summary>
    Public Sub New(FoodSubcategoryModel As FoodSubcategory, GivenViewModel As ViewModelBase)
        RootViewModel = GivenViewModel
        m_FoodSubcategoryModel = FoodSubcategoryModel
    End Sub

    Public Property RootViewModel As ViewModelBase

    Private ReadOnly m_FoodSubcategoryModel As FoodSubcategory
    Public ReadOnly Property FoodSubcategoryId As Integer
        Get
            Return m_FoodSubcategoryModel.ID
        End Get
    End Property

    Dim m_IsHighlighted As Boolean
    Public Property IsHighlighted As Boolean
        Get
            Return m_IsHighlighted
        End Get
        Set(value As Boolean)
            m_IsHighlighted = value
        End Set
    End Property

    Public ReadOnly Property UnitOfMeasure As String
        Get
            ' Guards against a missing model as well as a missing unit, falling back to "N/A" in
            ' either case.
            If m_FoodSubcategoryModel IsNot Nothing AndAlso m_FoodSubcategoryModel.GetUnitOfMeasureByCategoryCode IsNot Nothing Then
                Return m_FoodSubcategoryModel.GetUnitOfMeasureByCategoryCode
            Else
                Return "N/A"
            End If
        End Get
    End Property

    Public Property VendorMinimumInventoryId As Integer

    Private m_IsVariety As Boolean
    Public Property IsVariety As Boolean
        Get
            Return m_IsVariety
        End Get
        Set(value As Boolean)
            m_IsVariety = value
            ' Clearing the flag also clears the comment and its summary; the VarietyComment setter
            ' then recomputes m_IsVariety as False from the now-empty value.
            If Not m_IsVariety Then
                VarietyComment = Nothing
                VarietyCommentSummary = Nothing
            End If
            RaisePropertyChanged({"IsVariety", "IsVarietyCommentVisible", "VarietyComment", "VarietyCommentSummary"})
            ' Set on every assignment, even when the value is unchanged.
            RootViewModel.PageIsDirty = True
        End Set
    End Property

    Private m_VarietyComment As String
    Public Property VarietyComment As String
        Get
            Return m_VarietyComment
        End Get
        Set(value As String)
            m_VarietyComment = value

            ' Builds the display summary from the first 150 characters: a 200-character comment
            ' yields 150 characters plus "...", 153 in all, while a comment of exactly 150
            ' characters gets no ellipsis.
            If m_VarietyComment IsNot Nothing Then
                VarietyCommentSummary = m_VarietyComment.Left(150)
                If Len(m_VarietyComment) > 150 Then
                    VarietyCommentSummary += "..."
                End If
            Else
                VarietyCommentSummary = Nothing
            End If

            ' Derives the variety flag from the text instead of requiring a separate edit: a
            ' whitespace-only comment such as "   " still gets a summary but leaves IsVariety
            ' False.
            m_IsVariety = IIf(String.IsNullOrWhiteSpace(value), False, True)
            ' Both the flag and the visibility derived from it are notified, because the line
            ' above changes them without going through the IsVariety setter.
            RaisePropertyChanged({"VarietyComment", "IsVariety", "IsVarietyCommentVisible"})
            RootViewModel.PageIsDirty = True
        End Set
    End Property

    Public ReadOnly Property IsVarietyCommentVisible As Visibility
        Get
            If Me.IsVariety Then
                Return Visibility.Visible
            Else
                ' Hidden rather than Collapsed, so in WPF the comment area keeps its layout space
                ' while not shown.
                Return Visibility.Hidden
            End If
        End Get
    End Property

    Private m_VarietyCommentSummary As String
    Public Property VarietyCommentSummary As String
        Get
            Return m_VarietyCommentSummary
        End Get
        Set(value As String)
            m_VarietyCommentSummary = value
            RaisePropertyChanged("VarietyCommentSummary")
            RootViewModel.PageIsDirty = True
        End Set
    End Property

    Private m_Quantity As Integer?
    Public Property Quantity As Integer?
        Get
            Return m_Quantity
        End Get
        Set(value As Integer?)
            m_Quantity = value
            RaisePropertyChanged("Quantity")
            ' Raised after the change notification and before the page is marked dirty.
            RaiseEvent GridNeedsUpdate()
            RootViewModel.PageIsDirty = True
        End Set
    End Property

    Private m_BenefitQuantity As Decimal?
    Public Property BenefitQuantity As Decimal?
        Get
            Return m_BenefitQuantity
        End Get
        Set(value As Decimal?)
            ' Unlike the surrounding setters, this one neither notifies nor marks the page dirty.
            m_BenefitQuantity = value
        End Set
    End Property

    Private m_AvailableonPriceSurvey As Boolean
    Public Property AvailableonPriceSurvey As Boolean
        Get
            Return m_AvailableonPriceSurvey
        End Get
        Set(value As Boolean)
            m_AvailableonPriceSurvey = value
            ' Keeps the rule that a required item is also available: turning availability off
            ' clears the required flag. The backing field is written directly so the other
            ' setter's logic does not run.
            If Not m_AvailableonPriceSurvey Then
                m_RequiredOnPriceSurvey = False
            End If
            RaisePropertyChanged({"AvailableonPriceSurvey", "RequiredOnPriceSurvey"})
            RootViewModel.PageIsDirty = True
        End Set
    End Property

    Private m_RequiredOnPriceSurvey As Boolean
    Public Property RequiredOnPriceSurvey As Boolean
        Get
            Return m_RequiredOnPriceSurvey
        End Get
        Set(value As Boolean)
            m_RequiredOnPriceSurvey = value
            ' The mirror of that rule: marking an item as required turns availability on, and both
            ' names are notified so the two bound checkboxes stay in step.
            If m_RequiredOnPriceSurvey Then
                m_AvailableonPriceSurvey= True
            End If
            RaisePropertyChanged({"RequiredOnPriceSurvey", "AvailableonPriceSurvey"})
            RootViewModel.PageIsDirty = True
        End Set
    End Property

    Private m_UPCID As Integer?
    Public Property UPCID As Integer?
        Get
            Return m_UPCID
        End Get
        Set(value As Integer?)
            m_UPCID= value
            RaisePropertyChanged("UPCID")
            RootViewModel.PageIsDirty = True
        End Set
    End Property    

    Private m_UPCCode As String
    Public Property UPCCode As String
        Get
            Return m_UPCCode
        End Get
        Set(value As String)
            m_UPCCode = value
            RaisePropertyChanged("UPCCode")
            RootViewModel.PageIsDirty = True
        End Set
    End Property    

    Private m_UPCShortDescription As String
    Public Property UPCShortDescription As String
        Get
            Return m_UPCShortDescription
        End Get
        Set(value As String)
            m_UPCShortDescription = value
            RaisePropertyChanged("UPCShortDescription")
            RootViewModel.PageIsDirty = True
        End Set
    End Property 

    Private m_UPCDescription As String
    Public Property UPCDescription As String
        Get
            Return m_UPCDescription
        End Get
        Set(value As String)
            m_UPCDescription = value
            RaisePropertyChanged("UPCDescription")
            RootViewModel.PageIsDirty = True
        End Set
    End Property     

    Private m_PackageTypeName As String
    Public Property PackageTypeName As String
        Get
            Return m_PackageTypeName
        End Get
        Set(value As String)
            m_PackageTypeName = value
            RaisePropertyChanged("PackageTypeName")
            RootViewModel.PageIsDirty = True
        End Set
    End Property 

    Private m_PackageTypeID As Integer?
    Public Property PackageTypeID As Integer?
        Get
            Return m_PackageTypeID
        End Get
        Set(value As Integer?)
            m_PackageTypeID = value
            RaisePropertyChanged("PackageTypeID")
            RootViewModel.PageIsDirty = True
        End Set
    End Property 

    Private m_PackageSize As Decimal
    Public Property PackageSize As Decimal
        Get
            Return m_PackageSize
        End Get
        Set(value As Decimal)
            m_PackageSize = value
            RaisePropertyChanged("PackageSize")
            RootViewModel.PageIsDirty = True
        End Set
    End Property 

End Class
