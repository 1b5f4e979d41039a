' Adds a new UPC package type to a food subcategory from a popup. The caller supplies the category
' and subcategory codes, SubcategoryID, the unit-of-measure ID and the parent's dirty flag. The
' description, short description, quantity and package type setters each mark the page dirty and
' validate their own field. Save runs the full Validate: CheckPreSaveValidation runs the required
' checks, and a duplicate-description check against the subcategory's UPCs follows. Save then
' builds the next 7-character code, stores the UPC through the food data service, raises
' RefreshPackageTypeLists and restores the parent's dirty state. Cancel asks for confirmation when
' there are unsaved edits.
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Model
Imports Tormevo.Framework

Public Class MaintainInventoryPackageTypeVM : Inherits ViewModelBase

    Dim m_IsValidationActive As Boolean = True

#Region "Events"
    ''' <summary>
    ''' Raised with the saved UPC after a successful save, and with Nothing when an unedited popup
    ''' is cancelled; answering No at the cancel prompt closes without raising it.
    ''' </summary>
    Public Event RefreshPackageTypeLists(UPC As UPC)

    ''' <summary>
    ''' Holds the parent page's dirty state. Every edit here sets PageIsDirty to True, so saving or
    ''' discarding resets PageIsDirty to this value instead of leaving it True.
    ''' </summary>
    Private m_MainPageIsDirty As Boolean
    Public Property MainPageIsDirty() As Boolean
        Get
            Return m_MainPageIsDirty
        End Get
        Set(value As Boolean)
            m_MainPageIsDirty = value
        End Set
    End Property
#End Region

#Region "Properties"

    Private m_ShowPopup As Boolean
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Private m_PackageTypes As IList(Of Lookup.PackageType)
    ''' <summary>
    ''' Filled in Initialize as a new List copied from ConfigurationVM.PackageTypes, so adding or
    ''' removing items here leaves the configuration list unchanged.
    ''' </summary>
    Public ReadOnly Property PackageTypes() As IList(Of Lookup.PackageType)
        Get
            Return m_PackageTypes
        End Get
    End Property

    Private m_PackageType As Lookup.PackageType
    Public Property PackageType() As Lookup.PackageType
        Get
            Return m_PackageType
        End Get
        Set(value As Lookup.PackageType)
            ' No PropertyChanged is raised here directly; Validate(param) raises it for
            ' "PackageType" after checking the field, and the same holds for the other validated
            ' setters.
            m_PackageType = value
            PageIsDirty = True
            Validate("PackageType")
        End Set
    End Property

    Private m_CategoryCode As String
    Public Property CategoryCode() As String
        Get
            Return m_CategoryCode
        End Get
        Set(value As String)
            m_CategoryCode = value
            RaisePropertyChanged("CategoryCode")
        End Set
    End Property

    Private m_CategoryDescription As String
    Public Property CategoryDescription() As String
        Get
            Return m_CategoryDescription
        End Get
        Set(value As String)
            m_CategoryDescription = value
            RaisePropertyChanged("CategoryDescription")
        End Set
    End Property

    Private m_SubcategoryCode As String
    Public Property SubcategoryCode() As String
        Get
            Return m_SubcategoryCode
        End Get
        Set(value As String)
            m_SubcategoryCode = value
            RaisePropertyChanged("SubcategoryCode")
        End Set
    End Property

    ''' <summary>
    ''' Used both to load the UPCs for the duplicate check and to find the last code when saving;
    ''' setting it raises no notification.
    ''' </summary>
    Private m_SubcategoryID As Integer
    Public Property SubcategoryID() As Integer
        Get
            Return m_SubcategoryID
        End Get
        Set(value As Integer)
            m_SubcategoryID = value
        End Set
    End Property

    Private m_SubcategoryDescription As String
    Public Property SubcategoryDescription() As String
        Get
            Return m_SubcategoryDescription
        End Get
        Set(value As String)
            m_SubcategoryDescription = value
            RaisePropertyChanged("SubcategoryDescription")
        End Set
    End Property

    Private m_UOM As String
    Public Property UOM() As String
        Get
            Return m_UOM
        End Get
        Set(value As String)
            m_UOM = value
            RaisePropertyChanged("UOM")
        End Set
    End Property

    ''' <summary>
    ''' Copied unchanged to the new UPC's ctUnitOfMeasureID, so Nothing is stored as Nothing.
    ''' </summary>
    Private m_ctUOMID As Nullable(Of Integer)
    Public Property ctUOMID() As Nullable(Of Integer)
        Get
            Return m_ctUOMID
        End Get
        Set(value As Nullable(Of Integer))
            m_ctUOMID = value
        End Set
    End Property

    Private m_UPCDescription As String
    Public Property UPCDescription() As String
        Get
            Return m_UPCDescription
        End Get
        Set(value As String)
            m_UPCDescription = value
            ' Trimming happens only for non-Nothing values, so "   " becomes "" and then fails the
            ' required check, while Nothing stays Nothing.
            If m_UPCDescription IsNot Nothing Then
                m_UPCDescription = Trim(m_UPCDescription)
            End If
            PageIsDirty = True
            Validate("UPCDescription")
        End Set
    End Property

    Private m_UPCShortDescription As String
    Public Property UPCShortDescription() As String
        Get
            Return m_UPCShortDescription
        End Get
        Set(value As String)
            m_UPCShortDescription = value
            If m_UPCShortDescription IsNot Nothing Then
                m_UPCShortDescription = Trim(m_UPCShortDescription)
            End If
            Validate("UPCShortDescription")
            PageIsDirty = True
        End Set
    End Property

    Private m_Quantity As Decimal
    Public Property Quantity() As Decimal
        Get
            Return m_Quantity
        End Get
        Set(value As Decimal)
            ' Validate rejects zero and negatives, so 0 or -1.5 gets the QuantityZero error.
            m_Quantity = value
            Validate("Quantity")
            PageIsDirty = True
        End Set
    End Property
    ''' <summary>
    ''' Loaded on the first full Validate and reused after that, so a later change of SubcategoryID
    ''' does not reload it.
    ''' </summary>
    Private m_UPCList As List(Of UPC)
#End Region

#Region "Constructor"
    Sub New()
        Initialize()
    End Sub
#End Region

#Region "Initialization"
    Private Sub Initialize()
        m_PackageTypes = New List(Of Lookup.PackageType)(ConfigurationVM.PackageTypes)
    End Sub
#End Region

#Region "Commands"

    Public ReadOnly Property BPSaveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave, Function(param) Not PageIsReadOnly)
        End Get
    End Property
    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnSave(o As Object)

        If Validate() Then

            Dim newuPc As New UPC
            With newuPc
                .BenefitQuantity = Quantity
                .ShortDescription = UPCShortDescription
                .Description = UPCDescription
                .lkPackageTypeID = PackageType.ID
                ' Every UPC added here gets a package size of 1.
                .PackageSize = 1

                .ctUnitOfMeasureID = ctUOMID

                ' Category "12" and subcategory "345" give the base "12345", so the first code in
                ' that subcategory is "1234500".
                Dim codeBase As String = CategoryCode & SubcategoryCode
                ' This lookup passes False, while the duplicate check passes True. Only
                ' 7-character codes are considered, and they are sorted as strings; for
                ' equal-length digit strings that matches numeric order. FirstOrDefault?.Code
                ' yields Nothing when there are none.
                Dim lastCode = DataServicesFactory.GetFoodDataService().GetUpcsBySubcategoryID(SubcategoryID, False)
                Dim lastCodeBySubcategory = (From _Item In lastCode
                                             Where _Item.CodeLength = 7
                                             Select _Item).OrderByDescending(Function(_Item) _Item.Code).FirstOrDefault?.Code

                If (lastCodeBySubcategory.IsNullOrEmpty()) Then
                    ' The first code of a subcategory is the category and subcategory codes followed by "00";
                    ' later codes increment the last code of the subcategory.
                    .Code = codeBase & "00"

                Else
                    ' "1234507" becomes 1234508 and then "1234508". D7 keeps leading zeros, so
                    ' "0012345" becomes "0012346". CInt throws if the last code is not numeric.
                    .Code = (CInt(lastCodeBySubcategory) + 1).ToString("D7")
                End If
                .CodeLength = 7
                .FoodSubcategoryID = SubcategoryID

                ' AddOrUpdateUpc returns the stored ID, which is written back so event handlers
                ' receive the UPC with its ID.
                .ID = DataServicesFactory.GetFoodDataService().AddOrUpdateUpc(newuPc)

                PostStatusMessage(String.Format(StringTable.MinimumInventoryDefinition.InformationalMessages.NewPackageTypeAdded, .Code, PackageType.Name))
                RaiseEvent RefreshPackageTypeLists(newuPc)
            End With

            ShowPopup = False
            ' Restores the parent's dirty state, since the edits made here had set PageIsDirty to
            ' True.
            Me.PageIsDirty = m_MainPageIsDirty
        End If

    End Sub


    Private Sub OnCancel(Param As Object)
        ' Unsaved edits trigger a Yes/No/Cancel prompt, and OnCancelConfirm handles the answer
        ' instead of closing here.
        If PageIsDirty Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Save Changes?", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, AddressOf OnCancelConfirm, False)
            Return
        End If

        PageIsDirty = Me.m_MainPageIsDirty
        RaiseEvent RefreshPackageTypeLists(Nothing)
        ShowPopup = False

    End Sub

    ''' <summary>
    ''' Yes calls OnSave, which closes the popup only if validation passes. No discards the edits
    ''' and closes. Cancel, or any other result, leaves the popup open.
    ''' </summary>
    Private Sub OnCancelConfirm(e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
            OnSave(Nothing)
        ElseIf e.Result = MessageBoxResult.No Then
            PageIsDirty = Me.m_MainPageIsDirty
            ShowPopup = False
        End If

    End Sub

    ''' <summary>
    ''' Re-assigns each field not yet validated through its own setter, so its field check runs and
    ''' untouched fields get their required errors. As a side effect, each re-assignment also sets
    ''' PageIsDirty to True and trims the text again.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        If Not (HasBeenValidated("UPCDescription")) Then
            UPCDescription = m_UPCDescription
        End If
        If Not (HasBeenValidated("UPCShortDescription")) Then
            UPCShortDescription = m_UPCShortDescription
        End If
        If Not (HasBeenValidated("PackageType")) Then
            PackageType = m_PackageType
        End If
        If Not (HasBeenValidated("Quantity")) Then
            Quantity = m_Quantity
        End If
    End Sub

    Public Function Validate() As Boolean
        ClearAllValidationErrors()

        ' Check if all mandatory fields are filled in
        CheckPreSaveValidation()
        ' The duplicate check runs only when every required field has passed, so Trim is not
        ' applied to a missing description.
        If (IsValid) Then
            If (m_UPCList Is Nothing) Then
                m_UPCList = DataServicesFactory.GetFoodDataService().GetUpcsBySubcategoryID(SubcategoryID, True)
            End If

            If (m_UPCList IsNot Nothing AndAlso m_UPCList.Count > 0) Then
                For Each upcItem In m_UPCList
                    ' The comparison is case-insensitive against the trimmed entry, so an existing
                    ' "Box of 12" matches the entry "box of 12". Each match adds an error under
                    ' the field's name.
                    If (String.Equals((upcItem.Description.ToLower), Trim(UPCDescription).ToLower)) Then
                        AddValidationError("UPCDescription", String.Format(StringTable.MinimumInventoryDefinition.ValidationErrorMessages.AssignedPackageTypes, "Description", UPCDescription), MessageType.Erratum)
                        RaisePropertyChanged("UPCDescription")
                    End If

                    If (String.Equals((upcItem.ShortDescription.ToLower), Trim(UPCShortDescription).ToLower)) Then
                        AddValidationError("UPCShortDescription", String.Format(StringTable.MinimumInventoryDefinition.ValidationErrorMessages.AssignedPackageTypes, "Short Description", UPCShortDescription), MessageType.Erratum)
                        RaisePropertyChanged("UPCShortDescription")
                    End If
                Next
            End If
        End If
        IsValidationErrorSummaryVisible = Not IsValid
        Return IsValid
    End Function

    ''' <summary>
    ''' Clears and rechecks only the named field, then raises PropertyChanged for it. This is how
    ''' the setters notify the view.
    ''' </summary>
    Private Sub Validate(param As String)
        ClearValidationErrors(param)

        Select Case param

            Case "UPCDescription"

                If String.IsNullOrEmpty(UPCDescription) Then
                    AddValidationError("UPCDescription", String.Format(StringTable.GeneralRequiredFieldMessage, "UPC Description"), MessageType.Erratum)
                End If

            Case "UPCShortDescription"

                If String.IsNullOrEmpty(UPCShortDescription) Then
                    AddValidationError("UPCShortDescription", String.Format(StringTable.GeneralRequiredFieldMessage, "UPC Short Description"), MessageType.Erratum)
                End If

            Case "Quantity"
                If Quantity <= 0 Then
                    AddValidationError("Quantity", StringTable.MinimumInventoryDefinition.ValidationErrorMessages.QuantityZero, MessageType.Erratum)
                End If
            Case "PackageType"
                ' The field counts as missing unless both the package type and its
                ' PackageTypeModel are set.
                If (PackageType Is Nothing OrElse PackageType.PackageTypeModel Is Nothing) Then
                    AddValidationError("PackageType", String.Format(StringTable.GeneralRequiredFieldMessage, "Package Type"), MessageType.Erratum)
                End If
            ' Any other name only has its errors cleared and a notification raised.
            Case Else
        End Select

        RaisePropertyChanged(param)
    End Sub

#End Region

End Class
