' Represents one food category as a node in a minimum-inventory tree, wrapping a FoodCategory
' model and owning one child subcategory node per actual subcategory. The category is in one of
' two modes: a single category-level minimum, or per-subcategory minimums, and each mode switch is
' pushed down to every child. GridNeedsUpdate from the children and from this node's own Quantity
' change reach listeners through one event on this node. Most setters mark the root view model's
' page dirty, so RootViewModel must be set before any setter runs.
Imports System.Windows
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Framework
Imports Tormevo.Model


Public Class MinimumInventoryFoodCategoryTreeNode
  Inherits ViewModelBase

#Region "Private Member Variables"
  Private m_FoodCategoryModel As FoodCategory
  Private m_RootViewModel As ViewModelBase
  Private m_MinimumInventoryFoodSubcategoryTreeNodes As New ThreadSafeObservableCollection(Of MinimumInventoryFoodSubcategoryTreeNode)

  Private m_VendorMinimumInventoryId As Integer
  Private m_PeerGroupId As Integer


  Private m_IsVariety As Boolean
  Private m_VarietyComment As String
  Private m_VarietyCommentSummary As String
  Private m_Quantity As Integer?
  Private m_IsCategoryMinimum As Boolean
#End Region

#Region "Public Events"
  Public Event GridNeedsUpdate()
#End Region

#Region "Constructor"
  Public Sub New(ByVal FoodCategoryModel As FoodCategory,
                 ByVal GivenViewModel As ViewModelBase,
                 ByVal MinInventoryDefintionTypes As IList(Of MinimumInventoryDefinitionType),
                 ByVal PackageTypes As IList(Of PackageType))

    ' Assigned first because each child node is handed RootViewModel and the setters dereference
    ' it to set PageIsDirty.
    RootViewModel = GivenViewModel

    m_FoodCategoryModel = FoodCategoryModel
    ' Children are appended in Description order, so the tree lists subcategories alphabetically
    ' regardless of the model's own order.
    For Each foodSubcat In m_FoodCategoryModel.ActualFoodSubCategories.OrderBy(Function(o) o.Description)
              Dim MinimumInventoryFoodSubcategoryTreeNode As New MinimumInventoryFoodSubcategoryTreeNode(foodSubcat,
                                                                                                               RootViewModel)

      ' Subscribing here means a change in any child surfaces as this node's GridNeedsUpdate, so a
      ' listener needs only the category node.
      AddHandler MinimumInventoryFoodSubcategoryTreeNode.GridNeedsUpdate, AddressOf ReRaiseGridNeedsUpdate
      MinimumInventoryFoodSubcategoryTreeNodes.Add(MinimumInventoryFoodSubcategoryTreeNode)
    Next

  End Sub
#End Region

#Region "Public Properties"
  ''' <summary>
  ''' This property will be used in the View to streamline the 
  ''' ability to disable tab elements on this user control View based on a AccessString
  ''' </summary>
  Public ReadOnly Property CustomPageIsReadonly As Boolean
    Get
      ' Queried on every read rather than cached, so it reflects the security manager's current
      ' answer for the EventCalendar menu item.
      Return SecurityManager.IsReadOnly(SecurityMenuItemENUM.EventCalendar, False)
    End Get
  End Property

  Public Property RootViewModel As ViewModelBase
    Get
      Return m_RootViewModel
    End Get
    Set(value As ViewModelBase)
      m_RootViewModel = value
    End Set
  End Property

  ''' <summary>
  ''' Returns the Sublist of MinimumInventoryFoodSubcategoryTreeNodes
  ''' </summary>
  Public Property MinimumInventoryFoodSubcategoryTreeNodes() As ThreadSafeObservableCollection(Of MinimumInventoryFoodSubcategoryTreeNode)
    Get
      Return m_MinimumInventoryFoodSubcategoryTreeNodes
    End Get
    Set(value As ThreadSafeObservableCollection(Of MinimumInventoryFoodSubcategoryTreeNode))
      m_MinimumInventoryFoodSubcategoryTreeNodes = value
      RaisePropertyChanged("MinimumInventoryFoodSubcategoryTreeNodes")
    End Set
  End Property

  Public ReadOnly Property FoodCategoryId As Integer
    Get
      Return m_FoodCategoryModel.ID
    End Get
  End Property

  Public ReadOnly Property Description As String
    Get
      Return m_FoodCategoryModel.Description
    End Get
  End Property

  Public ReadOnly Property TextPlusDescription As String
    Get
      Return "Category: " & m_FoodCategoryModel.Description
    End Get
  End Property

  Public Property VendorMinimumInventoryId As Integer
    Get
      Return m_VendorMinimumInventoryId
    End Get
    Set(value As Integer)
      m_VendorMinimumInventoryId = value
    End Set
  End Property

  Public Property PeerGroupId As Integer
    Get
      Return m_PeerGroupId
    End Get
    Set(value As Integer)
      m_PeerGroupId = value
    End Set
  End Property

  Public Property IsVariety As Boolean
    Get
      Return m_IsVariety
    End Get
    Set(value As Boolean)
      m_IsVariety = value
      'Clear comment if the user deciedes to uncheck the isVariety checkbox
      If Not m_IsVariety Then
        ' Going through the VarietyComment setter also recomputes the summary and forces
        ' m_IsVariety to False, matching the value just stored.
        VarietyComment = Nothing
        VarietyCommentSummary = Nothing
      End If
      ' IsVarietyCommentVisible is derived from IsVariety, so it must be notified alongside it.
      RaisePropertyChanged("IsVariety", "IsVarietyCommentVisible", "VarietyComment", "VarietyCommentSummary")
      RootViewModel.PageIsDirty = True
    End Set
  End Property

  Public Property VarietyComment As String
    Get
      Return m_VarietyComment
    End Get
    Set(value As String)
      m_VarietyComment = value

      If m_VarietyComment IsNot Nothing Then
        ' Left returns the whole string when it is shorter than 150, e.g. a 200-character comment
        ' yields its first 150 characters plus "...", while one of exactly 150 gets no ellipsis.
        VarietyCommentSummary = Left(m_VarietyComment, 150)
        If Len(m_VarietyComment) > 150 Then VarietyCommentSummary += "..."
      Else
        VarietyCommentSummary = Nothing
      End If

      'Set IsVariety to true if there are no blanks, null checks to pick up whitespace and nulls
      m_IsVariety = IIf(String.IsNullOrWhiteSpace(value), False, True)
      RaisePropertyChanged("VarietyComment", "IsVariety")
      RootViewModel.PageIsDirty = True

    End Set
  End Property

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

  Public ReadOnly Property UnitOfMeasure() As String
    Get
      'Assuming that if 1 subcat has a blank uom they all are and 2 if 1 subcat's 
      'uom isn't blank they all work the same
      ' so return the first's subcat uom because all will be the same
      If m_FoodCategoryModel IsNot Nothing Then
        With m_FoodCategoryModel
          ' Reads the first entry in the model's own collection order, not the sorted child order;
          ' "N/A" results when the model or its subcategory list is missing or empty.
          If Not .ActualFoodSubCategories Is Nothing AndAlso .ActualFoodSubCategories.Count > 0 Then
            Return .ActualFoodSubCategories.First.GetUnitOfMeasureByCategoryCode
          End If
        End With
      End If

      Return "N/A"

    End Get
  End Property

  Public Property Quantity As Integer?
    Get
      Return m_Quantity
    End Get
    Set(value As Integer?)
      m_Quantity = value
      RaisePropertyChanged("Quantity")

      ' A category-level quantity change needs the same grid refresh as a child change, so it
      ' raises the shared event.
      RaiseEvent GridNeedsUpdate()
      RootViewModel.PageIsDirty = True
    End Set
  End Property

  Public Property IsCategoryMinimum As Boolean
    Get
      Return m_IsCategoryMinimum
    End Get
    Set(value As Boolean)
      m_IsCategoryMinimum = value
      ' Every assignment, even of an unchanged value, wipes the children's package, NTE and
      ' definition settings.
      SetChildrenIsCategoryMinimums(m_IsCategoryMinimum)
      RaisePropertyChanged("IsCategoryMinimum", "UseSubcategories", "IsCategoryTreeNodeEnabled")
    End Set
  End Property

  Public ReadOnly Property IsVarietyCommentVisible As Visibility
    Get
        ' Hidden rather than Collapsed keeps the comment area's layout space when variety is off.
        If IsVariety Then
            Return Visibility.Visible
        Else
            Return Visibility.Hidden
        End If
    End Get
  End Property

  Public Property UseSubcategories As Boolean
    Get
      ' UseSubcategories is the inverse view of m_IsCategoryMinimum; the two are never stored
      ' separately.
      Return Not m_IsCategoryMinimum
    End Get
    Set(value As Boolean)
      m_IsCategoryMinimum = Not value
      ' Switching mode discards category-level values; setting Quantity here also raises
      ' GridNeedsUpdate.
      Quantity = Nothing
      IsVariety = False
      VarietyComment = Nothing
      SetChildrenIsCategoryMinimums(m_IsCategoryMinimum)
      RaisePropertyChanged("IsCategoryMinimum", "UseSubcategories", "IsCategoryTreeNodeEnabled")
      RootViewModel.PageIsDirty = True
    End Set
  End Property

  Public ReadOnly Property IsCategoryTreeNodeEnabled As Boolean
    Get
      ' Non-short-circuit And evaluates the security check even when IsCategoryMinimum is False;
      ' the node is editable only in category-minimum mode on a writable page.
      Return IsCategoryMinimum And Not SecurityManager.IsReadOnly(SecurityMenuItemENUM.EventCalendar, False)
    End Get
  End Property
#End Region

#Region "Private Methods"
  Private Sub SetChildrenIsCategoryMinimums(ByVal IsCategoryMinimum As Boolean)
    For Each mivstn In MinimumInventoryFoodSubcategoryTreeNodes
      ' Beyond the mode flag, each child's package type, NTE flag, ids and definition types are
      ' zeroed and both definition lists emptied, so child configuration from the previous mode
      ' does not survive a switch.
      mivstn.IsCategoryMinimum = IsCategoryMinimum
      mivstn.MinimumStockingRequirementlkPackageTypeID = Nothing
      mivstn.IsCalculateNTEByPackageType = False
      mivstn.VendorMinimumInventoryId = 0
      mivstn.SurveyDefinitionType = 0
      mivstn.InventoryDefinitionType = 0
      mivstn.InventorySubcategoryDefinitions.Clear()
      mivstn.SurveySubcategoryDefinitions.Clear()
    Next
  End Sub

  Private Sub ReRaiseGridNeedsUpdate()
    ' Forwards a child's event unchanged as this node's own GridNeedsUpdate.
    RaiseEvent GridNeedsUpdate()
  End Sub

#End Region

End Class
