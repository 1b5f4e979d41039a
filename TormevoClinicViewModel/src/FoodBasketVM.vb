' Wraps a model FoodBasket for editing, and wraps each of its detail lines in FoodBasketDetailVM.
' Name, date and active setters write through to the model, mark the page dirty and rerun
' validation for that property. Start and end date validation depend on each other, so changing
' one rechecks the other and refreshes both. A name is checked for uniqueness against every basket
' from the vendor data service. CheckPreSaveValidation runs any checks the user never triggered.
' Detail lines take quantity, size and redemption count as text, convert them into the model and
' check that quantity and size are present.
Imports Tormevo.Model
Imports System.Collections.ObjectModel
Public Class FoodBasketVM
    Inherits ViewModelBase

    Private m_FoodBasketModel As Tormevo.Model.FoodBasket
    ''' <summary>
    ''' Lower bound for StartDate in Validate. While it is Nothing, the comparison gives Nothing,
    ''' which If treats as False, so the check is skipped.
    ''' </summary>
    Private m_OrigStartdate As Date?
    Private m_ToValidate As Boolean
    ''' <summary>
    ''' Held only here, not in the model, and changes to it raise no notification.
    ''' </summary>
    Private m_RequiredRedemptionCount As Integer?
    Private m_CreatedBy As String
    Private m_LastModifiedBy As String
    Private m_FoodBasketDetails As New ObservableCollection(Of FoodBasketDetailVM)
    Private m_IsFoodBasketUsed As Boolean
    Private m_IsActive As Boolean


    Public Sub New(FoodBasket As Model.FoodBasket)
        m_FoodBasketModel = FoodBasket
    End Sub

    Public Sub New()
        m_FoodBasketModel = New Model.FoodBasket
    End Sub

    Public Property FoodBasketModel As Tormevo.Model.FoodBasket
        Get
            Return m_FoodBasketModel
        End Get
        Set(ByVal value As Tormevo.Model.FoodBasket)
            m_FoodBasketModel = value
        End Set
    End Property
    Public Property OrigStartDate As Date?
        Get
            Return m_OrigStartdate
        End Get
        Set(value As Date?)
            m_OrigStartdate = value
            Me.RaisePropertyChanged("OrigStartDate")
        End Set
    End Property
    Public Property ToValidate As Boolean
        Get
            Return m_ToValidate
        End Get
        Set(value As Boolean)
            m_ToValidate = value
            Me.RaisePropertyChanged("ToValidate")
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the model ID directly, with no validation or notification. The name check
    ''' uses it to skip the basket's own record.
    ''' </summary>
    Public Property ID As Integer
        Get
            Return m_FoodBasketModel.ID
        End Get
        Set(value As Integer)
            m_FoodBasketModel.ID = value
        End Set
    End Property

    Public Property RequiredRedemptionCount As Integer?
        Get
            Return Me.m_RequiredRedemptionCount
        End Get
        Set(value As Integer?)
            Me.m_RequiredRedemptionCount = value
        End Set
    End Property

    Public Property Name As String
        Get
            Return m_FoodBasketModel.Name
        End Get
        Set(value As String)
            ' The raw value is compared but the trimmed value is stored. For example, setting "
            ' Bread " over "Bread" counts as a change: it stores "Bread", validates and marks the
            ' page dirty.
            If m_FoodBasketModel.Name <> value Then
                m_FoodBasketModel.Name = Trim(value)
                Me.Validate("Name")
                PageIsDirty = True
                Me.RaisePropertyChanged("Name")
            End If
        End Set
    End Property

    Public Property StartDate As Date?
        Get
            ' Always wraps the model date in a non-null value, so readers never see StartDate as
            ' Nothing.
            Return New Date?(m_FoodBasketModel.StartDate)
        End Get
        Set(value As Date?)
            ' A Nothing value is ignored: the model keeps its previous date, nothing is validated
            ' and the page is not marked dirty.
            If value.HasValue Then
                m_FoodBasketModel.StartDate = value.Value
                Me.Validate("StartDate")
                PageIsDirty = True
                Me.RaisePropertyChanged("StartDate")
            End If
        End Set
    End Property

    Public Property EndDate As Date?
        Get
            Return m_FoodBasketModel.EndDate
        End Get
        Set(value As Date?)
            ' Because Nothing is ignored, this property cannot clear an EndDate once it has one.
            If value.HasValue Then
                m_FoodBasketModel.EndDate = value
                Me.Validate("EndDate")
                PageIsDirty = True
                Me.RaisePropertyChanged("EndDate")
            End If
        End Set
    End Property

    Public Property CreatedBy As String
        Get
            Return m_CreatedBy
        End Get
        Set(value As String)
            m_CreatedBy = value
        End Set
    End Property

    Public Property LastModifiedBy As String
        Get
            Return m_LastModifiedBy
        End Get
        Set(value As String)
            m_LastModifiedBy = value
        End Set
    End Property


    Public Property FoodBasketDetails As ObservableCollection(Of FoodBasketDetailVM)
        Get
            ' Recreates an empty collection if it was set to Nothing, so the getter never returns
            ' Nothing.
            If m_FoodBasketDetails Is Nothing Then
                m_FoodBasketDetails = New ObservableCollection(Of FoodBasketDetailVM)()
            End If
            Return m_FoodBasketDetails
        End Get
        Set(value As ObservableCollection(Of FoodBasketDetailVM))
            m_FoodBasketDetails = value
            Me.RaisePropertyChanged("FoodBasketDetails")
        End Set
    End Property

    Public Property IsFoodBasketUsed As Boolean
        Get

            Return m_IsFoodBasketUsed
        End Get
        Set(value As Boolean)
            m_IsFoodBasketUsed = value
            ' NotIsFoodBasketUsed is derived from this value, so both names are raised together.
            Me.RaisePropertyChanged("IsFoodBasketUsed", "NotIsFoodBasketUsed")
        End Set
    End Property

    Public ReadOnly Property NotIsFoodBasketUsed As Boolean
        Get
            Return Not IsFoodBasketUsed
        End Get
    End Property

    Public Property IsActive As Boolean
        Get
            Return m_FoodBasketModel.IsActive
        End Get
        Set(value As Boolean)
            ' Marks the page dirty only on a real change; this property has no validation.
            If m_FoodBasketModel.IsActive <> value Then
                m_FoodBasketModel.IsActive = value
                Me.PageIsDirty = True
                Me.RaisePropertyChanged("IsActive")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Clears the property's errors and then adds any new ones. The final change notification is
    ''' skipped on the early Return paths.
    ''' </summary>
    Private Sub Validate(ByVal propertyName As String)

        ClearValidationErrors(propertyName)


        Select Case propertyName
            Case "Name"
                ' Name is required and must be unique, ignoring case, among other baskets whose
                ' EndDate is empty or today or later. For example, "Bread" clashes with
                ' "bread" ending tomorrow, but not with one that ended yesterday. A saved
                ' basket is not compared with its own stored record.
                If Name Is Nothing OrElse String.IsNullOrWhiteSpace(Name) Then
                    AddValidationError(propertyName, StringTable.VendorFoodBasketManagement.ValidationErrorMessages.Name, MessageType.Erratum)
                Else
                    If Name IsNot Nothing Then
                        ' The full basket list is fetched each time the name is validated, which
                        ' is every time Name changes.
                        Dim FoodBasketData As List(Of Tormevo.Model.FoodBasket) = Model.DataServicesFactory.GetVendorDataservice().GetAllFoodBaskets()
                        For Each _Item As Tormevo.Model.FoodBasket In FoodBasketData
                            If (Not _Item.EndDate.HasValue OrElse _Item.EndDate.HasValue AndAlso _Item.EndDate.Value >= Date.Today.Date) Then
                                ' Stops at the first clash, so at most one NameExists error is
                                ' added.
                                If _Item.ID <> ID AndAlso Name.ToLower.Equals(_Item.Name.ToLower) Then
                                    AddValidationError(propertyName, StringTable.VendorFoodBasketManagement.ValidationErrorMessages.NameExists, MessageType.Erratum)
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If

            Case "StartDate"

                If StartDate.ToString Is Nothing OrElse String.IsNullOrWhiteSpace(StartDate.ToString()) Then
                    AddValidationError(propertyName, StringTable.VendorFoodBasketManagement.ValidationErrorMessages.StartDate, MessageType.Erratum)
                Else
                    ' A past start date adds its error and returns, so the EndDate ordering check
                    ' and the final notification are skipped.
                    If StartDate < Date.Today Then
                        AddValidationError(propertyName, StringTable.VendorFoodBasketManagement.ValidationErrorMessages.StartDateValue, MessageType.Erratum)
                        Return
                    Else
                        ' The error text ends with the OrigStartDate value, to show the earliest
                        ' date allowed.
                        If StartDate < OrigStartDate Then
                            AddValidationError(propertyName, StringTable.VendorFoodBasketManagement.ValidationErrorMessages.StartDateCompare & OrigStartDate, MessageType.Erratum)
                        Else
                            ' This clears every EndDate error, including one added by EndDate's
                            ' own past-date check, before the ordering is rechecked.
                            ClearValidationErrors("EndDate")
                            ' Read as (EndDate > StartDate) = False, so an end date on or before
                            ' the start date fails. For example, a start and end both on the 12th
                            ' puts the ordering error on both properties.
                            If EndDate IsNot Nothing AndAlso EndDate.Value > StartDate = False Then
                                AddValidationError(propertyName, StringTable.VendorFoodBasketManagement.ValidationErrorMessages.StartDateEndDate, MessageType.Erratum)
                                AddValidationError("EndDate", StringTable.VendorFoodBasketManagement.ValidationErrorMessages.StartDateEndDate, MessageType.Erratum)

                            End If
                            ' Notifies EndDate so its error display refreshes after the errors
                            ' were cleared or added.
                            RaisePropertyChanged("EndDate")
                        End If
                    End If
                End If

            Case "EndDate"
                If EndDate IsNot Nothing Then
                    ' A past end date adds its error and returns, so StartDate is not rechecked on
                    ' this path.
                    If EndDate.Value < Date.Today Then
                        AddValidationError(propertyName, StringTable.VendorFoodBasketManagement.ValidationErrorMessages.EndDateValue, MessageType.Erratum)
                        Return
                    End If
                    ' StartDate is rechecked, not just cleared, so its own errors are kept.
                    Validate("StartDate")
                    ' Runs after the StartDate recheck has already added or cleared its own
                    ' errors, and adds the ordering error on both properties.
                    If EndDate.Value > StartDate = False Then
                        AddValidationError(propertyName, StringTable.VendorFoodBasketManagement.ValidationErrorMessages.StartDateEndDate, MessageType.Erratum)
                        AddValidationError("StartDate", StringTable.VendorFoodBasketManagement.ValidationErrorMessages.StartDateEndDate, MessageType.Erratum)

                    End If
                    ' Notifies StartDate so its display reflects errors added on its behalf.
                    RaisePropertyChanged("StartDate")
                End If
        End Select
        RaisePropertyChanged(propertyName)
    End Sub


    ''' <summary>
    ''' Runs each check that HasBeenValidated reports as not yet run, in the order Name, EndDate,
    ''' StartDate.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        If (Not HasBeenValidated("Name")) Then
            Validate("Name")
        End If
        If (Not HasBeenValidated("EndDate")) Then
            Validate("EndDate")
        End If
        If (Not HasBeenValidated("StartDate")) Then
            Validate("StartDate")
        End If
    End Sub
    ''' <summary>
    ''' Passes the base errors through unchanged.
    ''' </summary>
    Public Overrides ReadOnly Property ValidationErrors As IEnumerable(Of Tuple(Of String, MessageType))


        Get
            Return MyBase.ValidationErrors
        End Get
    End Property
End Class


''' <summary>
''' Wraps one model FoodBasketDetail line for editing and checks that quantity and size are present.
''' </summary>
Public Class FoodBasketDetailVM
    Inherits ViewModelBase
    Private m_FoodBasketDetailModel As Tormevo.Model.FoodBasketDetail
    ''' <summary>
    ''' The chosen category is kept only here. Unlike the subcategory, it is not written into the
    ''' model.
    ''' </summary>
    Private m_FoodCategoryItem As Tormevo.Model.FoodCategory
    Private m_FoodSubCategoryItem As Tormevo.Model.FoodSubcategory
    Private m_UnitofMeasure As String
    Private m_IsExisting As Boolean


    Public Property FoodBasketDetailModel As Tormevo.Model.FoodBasketDetail
        Get
            Return m_FoodBasketDetailModel
        End Get
        Set(value As Tormevo.Model.FoodBasketDetail)
            m_FoodBasketDetailModel = value
            Me.RaisePropertyChanged("FoodBasketDetailModel")
        End Set
    End Property

    Public Property ID As Integer
        Get
            Return m_FoodBasketDetailModel.ID
        End Get
        Set(value As Integer)
            m_FoodBasketDetailModel.ID = value
        End Set
    End Property

    Public Property FoodBasketID As Integer
        Get
            Return m_FoodBasketDetailModel.FoodBasketID
        End Get
        Set(ByVal Value As Integer)
            m_FoodBasketDetailModel.FoodBasketID = Value
            Me.RaisePropertyChanged("FoodBasketID")
        End Set

    End Property

    Public Property FoodCategoryItem() As Tormevo.Model.FoodCategory
        Get
            Return m_FoodCategoryItem
        End Get
        Set(ByVal value As Tormevo.Model.FoodCategory)
            m_FoodCategoryItem = value
            Me.RaisePropertyChanged("FoodCategoryItem")
        End Set
    End Property


    Public Property FoodSubCategoryItem() As Tormevo.Model.FoodSubcategory
        Get
            Return m_FoodSubCategoryItem
        End Get
        Set(ByVal value As Tormevo.Model.FoodSubcategory)
            m_FoodSubCategoryItem = value
            If value IsNot Nothing Then
                ' Copies only the subcategory ID into the model, and only when it differs. Setting
                ' Nothing leaves the model's previous ID in place.
                If Not FoodBasketDetailModel.FoodSubcategoryID = value.ID Then
                    FoodBasketDetailModel.FoodSubcategoryID = value.ID
                End If
            End If

            ' UnitofMeasure is derived from the subcategory, so it is raised here as well.
            Me.RaisePropertyChanged("FoodSubcategoryItem", "UnitofMeasure")

        End Set
    End Property
    Public ReadOnly Property UnitofMeasure As String
        Get

            If Not m_FoodSubCategoryItem Is Nothing Then
                ' Caches the unit name. After the subcategory is set to Nothing, the last cached
                ' name is still returned.
                m_UnitofMeasure = m_FoodSubCategoryItem.UnitOfMeasure.Name
            End If
            Return m_UnitofMeasure
        End Get
    End Property
    Public Property FoodSubcategoryID As Integer
        Get
            Return m_FoodBasketDetailModel.FoodSubcategoryID
        End Get
        Set(ByVal Value As Integer)
            m_FoodBasketDetailModel.FoodSubcategoryID = Value
            Me.RaisePropertyChanged("FoodSubcategoryID")
        End Set

    End Property

    Public Property Quantity As String
        Get
            Return m_FoodBasketDetailModel.Quantity
        End Get
        Set(ByVal Value As String)
            Me.ClearValidationErrors("Quantity")
            ' CDec throws on text that is not a number, such as an empty string, before Validate
            ' runs. The errors were already cleared by then.
            m_FoodBasketDetailModel.Quantity = CDec(Value)
            Me.Validate("Quantity")
            Me.RaisePropertyChanged("Quantity")
        End Set
    End Property
    Public Property RequiredRedemptionCount As String
        Get

            Return m_FoodBasketDetailModel.RequiredRedemptionCount

        End Get
        Set(ByVal Value As String)

            Me.ClearValidationErrors("RequiredRedemptionCount")
            ' CInt rounds halves to even, so "2.5" stores 2 and "3.5" stores 4. Text that is not a
            ' number throws before Validate runs.
            m_FoodBasketDetailModel.RequiredRedemptionCount = CInt(Value)
            Me.Validate("RequiredRedemptionCount")
            Me.RaisePropertyChanged("RequiredRedemptionCount")
        End Set
    End Property
    Public Property Size As String
        Get

            ' The getter returns the model's decimal as text, so the binding can edit it as a
            ' string.
            Return m_FoodBasketDetailModel.Size.ToString()

        End Get
        Set(ByVal Value As String)

            Me.ClearValidationErrors("Size")
            m_FoodBasketDetailModel.Size = CDec(Value)
            Me.Validate("Size")
            Me.RaisePropertyChanged("Size")
        End Set
    End Property
    Public Property IsGeneric As Boolean
        Get
            Return m_FoodBasketDetailModel.IsGeneric
        End Get
        Set(ByVal Value As Boolean)

            m_FoodBasketDetailModel.IsGeneric = Value

            Me.RaisePropertyChanged("IsGeneric")

        End Set
    End Property
    Public Property IsExisting As Boolean
        Get
            Return m_IsExisting

        End Get
        Set(value As Boolean)
            m_IsExisting = value
            Me.RaisePropertyChanged("IsExisting")
        End Set

    End Property
    ''' <summary>
    ''' Only Quantity and Size have rules; any other name just clears its errors and raises a
    ''' notification.
    ''' </summary>
    Public Sub Validate(propertyName As String)
        Me.ClearValidationErrors(propertyName)

        Select Case propertyName
            Case "Quantity"
                If String.IsNullOrEmpty(Quantity) Then
                    Me.AddValidationError(propertyName, StringTable.VendorFoodBasketManagement.ValidationErrorMessages.Quantity, MessageType.Erratum)
                    Return
                End If
            Case "Size"
                If String.IsNullOrEmpty(Size) Then
                    Me.AddValidationError(propertyName, StringTable.VendorFoodBasketManagement.ValidationErrorMessages.Size, MessageType.Erratum)
                    Return
                End If

        End Select
        Me.RaisePropertyChanged(propertyName)
    End Sub
    ''' <summary>
    ''' Checks Size and then Quantity, each only if it has not been validated yet.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        If Not HasBeenValidated("Size") Then
            Validate("Size")

        End If
        If Not HasBeenValidated("Quantity") Then
            Validate("Quantity")

        End If
    End Sub


    Public Overrides ReadOnly Property ValidationErrors As IEnumerable(Of Tuple(Of String, MessageType))
        Get
            Return MyBase.ValidationErrors
        End Get
    End Property

    Public Sub New(FoodBasketDetail As Model.FoodBasketDetail)
        m_FoodBasketDetailModel = FoodBasketDetail
    End Sub
    ''' <summary>
    ''' Starts from a new empty model, so the pass-through properties work before any model is
    ''' assigned.
    ''' </summary>
    Public Sub New()
        m_FoodBasketDetailModel = New Model.FoodBasketDetail
    End Sub


End Class
