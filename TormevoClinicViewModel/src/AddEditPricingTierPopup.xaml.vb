' Edits a pricing tier's name and description in a popup without touching the tier until save. The
' constructor copies the tier's name, description and ID into local fields, and the bound
' properties change only those copies. On save the subcategory and name are validated. A tier with
' ID 0 then gets a display order one past the number of tiers already stored for its subcategory.
' The edited values are copied back onto the tier, the popup is hidden and
' EditPricingTierPopupSave is raised with the tier; cancel only hides the popup.
Imports Tormevo.Framework
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Events

Public Class AddEditPricingTierPopup : Inherits ViewModelBase

#Region "Command Properties"

    Public ReadOnly Property BPSaveCommand As System.Windows.Input.ICommand
        Get
            ' A new RelayCommand is built on every read, and it can execute only while the page is
            ' not read-only.
            Return New Framework.RelayCommand(AddressOf OnSave, Function()
                                                                    Return Not PageIsReadOnly
                                                                End Function)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New Framework.RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Name, description and ID are copied rather than bound directly, so edits can be discarded on
    ''' cancel; the ID is turned into a string for read-only display.
    ''' </summary>
    Public Sub New(ByVal PricingTierVM As FoodSubcategoryPricingTierVM)
        m_SelectedPricingTier = PricingTierVM
        m_TierName = PricingTierVM.TierName
        m_TierDescription = PricingTierVM.Description
        m_TierID = PricingTierVM.ID.ToString()
    End Sub

#End Region

#Region "Control Properties"
    Dim m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return Me.m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            Me.RaisePropertyChanged("ShowPopup")
        End Set
    End Property

#End Region

#Region "UI Properties"
    Dim m_TierDescription As String
    Public Property TierDescription() As String

        Get
            Return Me.m_TierDescription
        End Get
        Set(ByVal value As String)
            m_TierDescription = value
            Me.RaisePropertyChanged("TierDescription")
        End Set
    End Property

    Dim m_TierID As String
    Public ReadOnly Property TierID() As String
        Get
            Return Me.m_TierID
        End Get

    End Property


    Dim m_TierName As String
    Public Property TierName() As String

        Get
            Return Me.m_TierName
        End Get
        Set(ByVal value As String)
            m_TierName = value
            Me.RaisePropertyChanged("TierName")
        End Set
    End Property

    Dim m_SelectedPricingTier As FoodSubcategoryPricingTierVM
    Public Property SelectedPricingTier() As FoodSubcategoryPricingTierVM
        Get
            Return m_SelectedPricingTier
        End Get
        Set(ByVal value As FoodSubcategoryPricingTierVM)
            m_SelectedPricingTier = value
            RaisePropertyChanged("SelectedPricingTier")
        End Set
    End Property

    ''' <summary>
    ''' A tier whose ID is 0 is treated as one that has not been stored yet.
    ''' </summary>
    Public ReadOnly Property IsAddNewTier As Boolean
        Get
            Return SelectedPricingTier IsNot Nothing And SelectedPricingTier.ID.Value = 0
        End Get
    End Property


    Dim m_AllFoodSubcategories As List(Of FoodSubcategoryForUpcVM)
    Public Property AllFoodSubcategories As List(Of FoodSubcategoryForUpcVM)
        Get

            Return m_AllFoodSubcategories

        End Get
        Set(ByVal value As List(Of FoodSubcategoryForUpcVM))
            m_AllFoodSubcategories = value
            RaisePropertyChanged("AllFoodSubcategories")
        End Set
    End Property

    Dim m_SelectedFoodSubcategory As FoodSubcategoryForUpcVM
    Public Property SelectedFoodSubcategory As FoodSubcategoryForUpcVM
        Get

            Return m_SelectedFoodSubcategory

        End Get
        Set(ByVal value As FoodSubcategoryForUpcVM)
            m_SelectedFoodSubcategory = value
            RaisePropertyChanged("SelectedFoodSubcategory")
        End Set

    End Property

#End Region

#Region "Icommand Handlers"
    Dim m_SubcatTierCount As Integer
    Private Sub OnSave(ByVal param As Object)

        ' The count is taken before validation but is used only for a new tier; if the subcategory
        ' already has 3 tiers, the new tier's DisplayOrder becomes 4.
        m_SubcatTierCount = GetSubcatTierCount()
        If Validate() Then
            If IsAddNewTier Then SelectedPricingTier.PricingTierModel.DisplayOrder = m_SubcatTierCount + 1

            ' The edited values reach the tier object only here, after validation passes.
            SelectedPricingTier.TierName = TierName
            SelectedPricingTier.Description = TierDescription

            ShowPopup = False
            ' Subscribers receive the tier object itself, now carrying the edited name and
            ' description.
            RaiseEvent EditPricingTierPopupSave(SelectedPricingTier)
        Else
            'validation failed
            'return to user
        End If
    End Sub


    ''' <summary>
    ''' Edits live only in the local copies, so hiding the popup leaves the tier unchanged.
    ''' </summary>
    Private Sub OnCancel(ByVal NavigateTo As Object)
        ShowPopup = False
    End Sub


#End Region

#Region "Validation"
    Private Function Validate() As Boolean

        ' Errors from an earlier attempt are cleared so that only the current problems are
        ' reported.
        ClearAllValidationErrors()

        ' A subcategory ID below 1 counts as no subcategory chosen.
        If SelectedPricingTier.PricingTierModel.FoodSubcategoryID < 1 Then
            AddValidationError("Subcategory Name", "Subcategory is required.", MessageType.Erratum)
        End If

        If String.IsNullOrWhiteSpace(TierName) Then
            AddValidationError("Tier Name", "Tier Name is required.", MessageType.Erratum)
        End If

        ' The error summary is shown only when at least one check failed.
        IsValidationErrorSummaryVisible = Not IsValid


        Return IsValid
    End Function

    ''' <summary>
    ''' Counts the tiers stored for the tier's current subcategory; OnSave uses the count to place a
    ''' new tier last.
    ''' </summary>
    Private Function GetSubcatTierCount() As Integer

        Dim foodsubcatPricingTiers = FoodSubcategoryPricingTier.GetPricingTiersBySubcatID(SelectedPricingTier.PricingTierModel.FoodSubcategoryID)

        Return foodsubcatPricingTiers.Count


    End Function

#End Region

#Region "Public Methods"


    Public Event EditPricingTierPopupSave(PricingTierVM As FoodSubcategoryPricingTierVM)


#End Region

End Class
