Imports Tormevo.Model

''' <summary>
''' Edits the timeframe of one food-subcategory authorization or one regional-area authorization in
''' a popup. Each setter runs validation, and a confirmed save raises OKCommand and closes the
''' popup.
''' </summary>
Public Class FoodAuthorizationTimeframe
    Inherits ViewModelBase

    Private m_StartDate As DateTime
    Private m_EndDate As Nullable(Of DateTime)
    Private m_MaximumEndDateAlreadyDefined As Nullable(Of DateTime)
    Private m_AnyFutureAuthorizations As Boolean
    Private m_RFO As Decimal
    Private m_AuthorizationID As Integer
    Private m_CanChangeStartDate As Boolean
    Private m_IsFormula As Boolean
    Private m_FoodSubcategoryID As Integer
    Private m_ShowPopup As Boolean
    Private m_IsFoodAuthorization As Boolean
    Private m_AllRegionalAreas As List(Of RegionalAreaTransport)
    Private m_SelectedRegionalArea As RegionalAreaTransport
    Private m_IsNewMode As Boolean
    Private m_RegionalAreaName As String
    Private m_RegionalAreaID As Integer

    ''' <summary>
    ''' New food authorization. The start date is defaulted here and must fall after any end date
    ''' already defined for the subcategory.
    ''' </summary>
    Public Sub New(ByVal IsFormula As Boolean, ByVal FoodSubcateogryID As Integer, ByVal AnyAuthorizationsThatAlreadyStartToday As Boolean, ByVal MaximumEndDateAlreadyDefined As Nullable(Of DateTime), ByVal AnyFutureAuthorization As Boolean)
        m_IsFoodAuthorization = True
        m_IsFormula = IsFormula
        m_FoodSubcategoryID = FoodSubcateogryID

        'start and end dates are not setup yet
        m_CanChangeStartDate = True
        m_AuthorizationID = 0
        ClearAllValidationErrors()

        If MaximumEndDateAlreadyDefined.HasValue Then
            ' Date.MinValue leaves the start empty, so validation reports "Start Date is required"
            ' and the user has to pick a date.
            If AnyAuthorizationsThatAlreadyStartToday Then
                'There is already a FA that starts today for this subcategory ID.  Therefore, we should mark this instance of
                '  the FSupps Authorization Page as a new date does not start today.  The user should not be able to search past
                '  with an Auth that starts today.
                Me.AuthorizationStartDate = Date.MinValue
            Else
                ' The day after the latest existing end date is the earliest start that validation
                ' accepts. An end on the 30th of a 31-day month gives a start on the 31st.
                Me.AuthorizationStartDate = MaximumEndDateAlreadyDefined.Value.AddDays(1)
            End If
        Else
            If AnyAuthorizationsThatAlreadyStartToday Then
                Me.AuthorizationStartDate = Date.MinValue
            Else
                Me.AuthorizationStartDate = TormevoDate.Today
            End If
        End If

        ' These are stored only after the start date setter has run, so validation during
        ' construction does not yet compare against the maximum end date.
        m_MaximumEndDateAlreadyDefined = MaximumEndDateAlreadyDefined
        m_AnyFutureAuthorizations = AnyFutureAuthorization
        Me.HelpLink = Help.Define_Authorization_Time_Frame
        PageIsDirty = False
    End Sub

    ''' <summary>
    ''' Edits an existing food authorization from its stored record.
    ''' </summary>
    Public Sub New(ByVal IsFormula As Boolean, ByVal Auth As AuthorizationTimeframe, ByVal MaximumEndDateAlreadyDefined As Nullable(Of DateTime), ByVal AnyFutureAuthorization As Boolean)
        ClearAllValidationErrors()

        m_IsFoodAuthorization = True

        m_IsFormula = IsFormula

        m_FoodSubcategoryID = Auth.FoodSubcategoryID

        ' m_CanChangeStartDate is still False while this setter validates, so no start-date rule
        ' is checked during construction.
        Me.AuthorizationStartDate = Auth.StartDate

        'you cannot update the start date after it has already started
        m_CanChangeStartDate = (Auth.StartDate >= TormevoDate.Today)

        ' EndDate must not be Nothing, because And evaluates both sides and Length is read first.
        ' A string that is not a date is treated as no end date.
        If Auth.EndDate.Length > 0 And IsDate(Auth.EndDate) Then
            Me.AuthorizationEndDate = CDate(Auth.EndDate)
        Else
            'if there is no end date specified then this Authorization does not end.
            'end date is set to Nothing by default, so leave blank and don't stamp values into this variable
        End If

        ' An empty RFO becomes 0. A non-empty RFO must convert with CDec, or the constructor
        ' throws.
        If Auth.RFO.Length > 0 Then
            Me.RFO = CDec(Auth.RFO)
        Else
            Me.RFO = 0
        End If

        m_AuthorizationID = Auth.AuthorizationID

        m_MaximumEndDateAlreadyDefined = MaximumEndDateAlreadyDefined
        m_AnyFutureAuthorizations = AnyFutureAuthorization
        Me.HelpLink = Help.Define_Authorization_Time_Frame
        PageIsDirty = False
    End Sub

    ''' <summary>
    ''' Regional-area authorization. In new mode the area is picked from a loaded list and RAAuth is
    ''' not read; otherwise the area comes from RAAuth.
    ''' </summary>
    Public Sub New(ByVal RAAuth As RegionalAreaAuthorizationTimeframe, ByVal MaximumEndDateAlreadyDefined As Nullable(Of DateTime), ByVal AnyFutureAuthorization As Boolean, ByVal IsNewMode As Boolean)
        m_IsFoodAuthorization = False
        m_IsFormula = False
        m_IsNewMode = IsNewMode

        m_MaximumEndDateAlreadyDefined = MaximumEndDateAlreadyDefined
        m_AnyFutureAuthorizations = AnyFutureAuthorization

        If m_IsNewMode Then
            ' Loading this list makes a SelectedRegionalArea required in Validate. Edit mode
            ' leaves the list as Nothing.
            m_AllRegionalAreas = Model.RegionalArea.GetRegionalAreaAssociations(1, TormevoDate.Today)

            m_CanChangeStartDate = True
            ' When future authorizations exist, the start stays at Date.MinValue and no validation
            ' runs for it here.
            If Not AnyFutureAuthorization Then
                Me.AuthorizationStartDate = TormevoDate.Today
            End If

            Me.AuthorizationEndDate = Nothing
            m_AuthorizationID = 0
        Else
            m_RegionalAreaName = RAAuth.RegionalAreaName
            m_RegionalAreaID = RAAuth.RegionalAreaID

            ' As in the food edit constructor, this setter validates before m_CanChangeStartDate
            ' is set.
            Me.AuthorizationStartDate = RAAuth.StartDate

            'you cannot update the start date after it has already started
            m_CanChangeStartDate = (RAAuth.StartDate >= TormevoDate.Today)

            If RAAuth.EndDate.Length > 0 And IsDate(RAAuth.EndDate) Then
                Me.AuthorizationEndDate = CDate(RAAuth.EndDate)
            Else
                'if there is no end date specified then this Authorization does not end.
                'end date is set to Nothing by default, so leave blank and don't stamp values into this variable
            End If

            m_AuthorizationID = RAAuth.AuthorizationID
        End If

        Me.HelpLink = Help.Define_Authorization_Time_Frame
        PageIsDirty = False
    End Sub

    Public Property IsFoodAuthorization As Boolean
        Get
            Return m_IsFoodAuthorization
        End Get
        Set(value As Boolean)
            m_IsFoodAuthorization = value
            RaisePropertyChanged("IsFoodAuthorization")
        End Set
    End Property

    Public ReadOnly Property IsNotFoodAuthorization As Boolean
        Get
            ' True only when editing an existing regional-area authorization.
            Return (Not IsFoodAuthorization And Not IsNewRegionalArea)
        End Get
    End Property

    Public ReadOnly Property IsNewRegionalArea As Boolean
        Get
            Return m_IsNewMode
        End Get
    End Property

    Public ReadOnly Property RegionalAreaName As String
        Get
            ' This is the configured label for regional areas, not this authorization's area,
            ' which RegionalArea returns.
            Return SystemConfiguration.Current.RegionalAreaName
        End Get
    End Property

    Public ReadOnly Property RegionalArea As String
        Get
            Return m_RegionalAreaName
        End Get
    End Property

    Public ReadOnly Property RegionalAreaID As Integer
        Get
            Return m_RegionalAreaID
        End Get
    End Property

    Public Property AuthorizationStartDate As Date
        Get
            Return m_StartDate
        End Get
        Set(value As Date)
            m_StartDate = value
            Validate("AuthorizationStartDate")

            ' Every assignment marks the page dirty, including those made by CheckPreSaveValidation;
            ' the constructors clear the flag once they finish.
            PageIsDirty = True
            RaisePropertyChanged("AuthorizationStartDate")
        End Set
    End Property

    Public Property AuthorizationEndDate As Nullable(Of Date)
        Get
            Return m_EndDate
        End Get
        Set(value As Nullable(Of Date))
            m_EndDate = value
            Validate("AuthorizationEndDate")

            PageIsDirty = True
            RaisePropertyChanged("AuthorizationEndDate")
        End Set
    End Property

    Public Property RFO As Decimal
        Get
            Return m_RFO
        End Get
        Set(value As Decimal)
            m_RFO = value
            Validate("RFO")

            PageIsDirty = True
            RaisePropertyChanged("RFO")
        End Set
    End Property

    Public ReadOnly Property CanChangeStartDate As Boolean
        Get
            Return m_CanChangeStartDate
        End Get
    End Property

    Public ReadOnly Property AuthorizationID As Integer
        Get
            Return m_AuthorizationID
        End Get
    End Property

    Public ReadOnly Property RequiresReconstitutedFluidOunces As Boolean
        Get
            Return m_IsFormula
        End Get
    End Property

    Public ReadOnly Property IsReconstitutedFluidOunceEnabled As Boolean
        Get
            'Can only change the RFO for an new authorization and for a Formula FA
            Return m_IsFormula And (m_StartDate >= TormevoDate.Today Or m_RFO = 0)
        End Get
    End Property

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public ReadOnly Property AllRegionalAreas() As List(Of RegionalAreaTransport)
        Get
            Return m_AllRegionalAreas
        End Get
    End Property

    Public Property SelectedRegionalArea As RegionalAreaTransport
        Get
            Return m_SelectedRegionalArea
        End Get
        Set(value As RegionalAreaTransport)
            m_SelectedRegionalArea = value
            Validate("SelectedRegionalArea")
            RaisePropertyChanged("SelectedRegionalArea")
        End Set
    End Property

    Public ReadOnly Property SelectedRegionalAreaID As Integer
        Get
            ' The ID from an edited authorization wins over the list selection. With neither, 0 is
            ' returned, which Validate reports as a missing selection.
            If (m_RegionalAreaID > 0) Then
                Return m_RegionalAreaID
            Else
                Return If(SelectedRegionalArea Is Nothing, 0, SelectedRegionalArea.ID)
            End If
        End Get
    End Property

    Public Overrides Sub CheckPreSaveValidation()
        ClearAllValidationErrors()

        'Checking for validation here so messages are displayed on the page
        'without causing a flood of messages at the start of the page
        If Not HasBeenValidated("RFO") Then
            ' Reassigning each property to its own value re-runs its setter, which validates and
            ' raises change notification.
            RFO = m_RFO
        End If

        If Not HasBeenValidated("AuthorizationStartDate") Then
            AuthorizationStartDate = m_StartDate
        End If

        If Not HasBeenValidated("AuthorizationEndDate") Then
            AuthorizationEndDate = m_EndDate
        End If

        If Not HasBeenValidated("SelectedRegionalArea") Then
            ' No assignment is made here, so the selection does not mark the page dirty.
            Validate("SelectedRegionalArea")
        End If
    End Sub

    Private Sub Validate(ByVal propertyName As String)
        ClearValidationErrors(propertyName)

        If String.Equals(propertyName, "RFO") Then
            'make sure rfo is within range.
            If RFO >= 10000 Then
                AddValidationError(propertyName, "RFO must be less than 10,000", MessageType.Erratum)
            End If

            ' Formula authorizations also need a positive RFO.
            If m_IsFormula Then
                If RFO <= 0 Then
                    AddValidationError(propertyName, StringTable.FoodSubCategory.ReconstitutedFluidOuncesIsRequired, MessageType.Erratum)
                    Me.IsValidationErrorSummaryVisible = True
                End If
            End If
        ElseIf String.Equals(propertyName, "SelectedRegionalArea") Then
            ' Only the new regional-area mode loads this list, so only that mode requires a
            ' selection.
            If m_AllRegionalAreas IsNot Nothing Then
                If Me.SelectedRegionalArea Is Nothing OrElse Me.SelectedRegionalAreaID = 0 Then
                    AddValidationError(propertyName, "A selection is required.", MessageType.Erratum)
                    RaisePropertyChanged("SelectedRegionalArea")
                End If
            End If
        Else
            ' Start rules apply only while the start date is still editable. Date.MinValue is the
            ' "not chosen" marker that the constructors set.
            If String.Equals(propertyName, "AuthorizationStartDate") And Me.CanChangeStartDate Then
                If Me.AuthorizationStartDate = Date.MinValue Then
                    AddValidationError(propertyName, "Start Date is required", MessageType.Erratum)
                Else
                    ' The check against earlier end dates runs for a new authorization, and for an
                    ' edited one with no end date (one with an end date may itself hold the latest
                    ' end). For example, if the latest end is the 30th, a start on the 30th fails
                    ' and a start on the 31st passes.
                    If AuthorizationEndDate IsNot Nothing Then
                        If AuthorizationEndDate < AuthorizationStartDate Then
                            AddValidationError(propertyName, "End Date cannot be before the Start Date", MessageType.Erratum)
                        End If
                    End If
                    If (AuthorizationEndDate Is Nothing OrElse m_AuthorizationID = 0) AndAlso m_MaximumEndDateAlreadyDefined.HasValue AndAlso AuthorizationStartDate <= m_MaximumEndDateAlreadyDefined.Value Then
                        'If the start date can change and there is already an end date defined for this subcategory, 
                        '  the start date has to be greater than the currently defined end date.
                        AddValidationError(propertyName, "Start Date cannot be less than or equal to " & m_MaximumEndDateAlreadyDefined.Value.ToShortDateString & _
                                 " since it is a previous defined end date.", MessageType.Erratum)
                    End If
                End If

            ElseIf (String.Equals(propertyName, "AuthorizationEndDate")) Then
                ' The past check comes first, so an end date that is both past and before the
                ' start shows only the past message. This compares whole days, while the start
                ' comparison below uses full values.
                If (AuthorizationEndDate IsNot Nothing) AndAlso (AuthorizationEndDate.Value.Date < TormevoDate.Today.Date) Then
                    AddValidationError(propertyName, "End Date cannot be in the past", MessageType.Erratum)
                ElseIf (AuthorizationEndDate IsNot Nothing) AndAlso (AuthorizationEndDate < AuthorizationStartDate) Then
                    AddValidationError(propertyName, "End Date cannot be before the Start Date", MessageType.Erratum)
                End If
            End If
        End If

        ' Regional-area dates must also fall on a month boundary. In a 30-day month, day 1 or day
        ' 30 passes and day 15 fails. Date.MinValue is day 1, so it passes this rule.
        If Not m_IsFoodAuthorization Then
            If String.Equals(propertyName, "AuthorizationStartDate") And Me.CanChangeStartDate Then
                If Not AuthorizationStartDate.Day = Date.DaysInMonth(AuthorizationStartDate.Year, AuthorizationStartDate.Month) And Not AuthorizationStartDate.Day = 1 Then
                    AddValidationError(propertyName, "Start Date must be the first or last day of the month.", MessageType.Erratum)
                End If
            ElseIf String.Equals(propertyName, "AuthorizationEndDate") Then
                If AuthorizationEndDate IsNot Nothing AndAlso (Not AuthorizationEndDate.Value.Day = Date.DaysInMonth(AuthorizationEndDate.Value.Year, AuthorizationEndDate.Value.Month) And Not AuthorizationEndDate.Value.Day = 1) Then
                    AddValidationError(propertyName, "End Date must be the first or last day of the month.", MessageType.Erratum)
                End If
            End If
        End If
    End Sub

    Public Event OKCommand()

    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            ' A new RelayCommand is returned on every read.
            Return New RelayCommand(AddressOf OnPopupCancel)
        End Get
    End Property

    Private Sub OnPopupCancel(ByVal param As Object)
        If (PageIsDirty) Then
            ' Yes saves, No discards and closes, and Cancel leaves the popup open unchanged.
            ShowMessageBox(StringTable.GeneralCancelMessage,
                              "Confirm Cancel",
                              MessageBoxButton.YesNoCancel,
                              MessageBoxImage.Exclamation,
                              AddressOf OnCancelConfirmation,
                              False)
        Else
            Me.ShowPopup = False
        End If
    End Sub

    Private Sub OnCancelConfirmation(Param As MessageBoxButtonPressedEventArgs)
        If Param.Result = MessageBoxResult.Yes Then
            'Since we are Saving, we will not try to clear the validation errors here.
            OnPopupSave(Nothing)
        ElseIf Param.Result = MessageBoxResult.No Then
            Me.ClearAllValidationErrors()
            Me.ShowValidationErrorSummaryPopup = False
            Me.PageIsDirty = False
            Me.ShowPopup = False
        End If
    End Sub

    Public ReadOnly Property BPSaveCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnPopupSave)
        End Get
    End Property

    Private Sub OnPopupSave(ByVal param As Object)
        ClearAllValidationErrors()

        CheckPreSaveValidation()

        ' IsValid reflects the checks run just above. When it is false, nothing is saved and
        ' OKCommand is not raised.
        If IsValid Then

            Dim contracts As List(Of RebateContractSubcatData) =
              RebateContractSubcatData.SearchRebateContractsForSubcategory(m_FoodSubcategoryID)

            Dim strBuilder As String = String.Empty

            'Is there a different timeframe for any contract associated with a Food Subcategory?
            For Each c As RebateContractSubcatData In contracts
                ' Only the end side is compared: a contract that starts or ends after this end
                ' date is listed. Without an end date, no contract is flagged.
                If ((Me.AuthorizationEndDate IsNot Nothing) AndAlso ((c.ContractStartDate > Me.AuthorizationEndDate) OrElse
                       (c.ContractEndDate > Me.AuthorizationEndDate))) Then
                    strBuilder &= "The Food Subcategory is defined as a part of Rebate Contract #" & c.ContractId & " whose contract timeframe does not align with this definition." & vbCrLf
                    strBuilder &= "The Rebate Contract starts on " & c.ContractStartDate.ToShortDateString & " and ends on " & c.ContractEndDate.ToShortDateString & "." & vbCrLf
                End If
            Next

            ' Package, inventory and price-survey conflicts are checked only when an end date is
            ' set and no future authorization exists.
            If m_AnyFutureAuthorizations = False And Me.AuthorizationEndDate IsNot Nothing Then
                'Is there a Default Food Package for this Food Subategory?
                Dim lstFoods As List(Of Food) = Food.GetFoodsForAllSubcategories()
                ' Only foods with an initial quantity above 0 count as part of a default package.
                Dim blnHasFoods As Boolean = lstFoods.Where(Function(_F) _F.FoodSubcategoryID = m_FoodSubcategoryID And _F.InitialQuantity > 0).Any()

                If blnHasFoods = True Then
                    strBuilder &= "The Food Subcategory is currently defined as a part of a Default Food Package." & vbCrLf
                End If

                'Is the Food Subcategory associated with a Product and therefore an Inventory depository?
                Dim objProduct As Model.Product = FoodIssuance.GetProductbyFoodSubcategoryID(m_FoodSubcategoryID)

                If (objProduct IsNot Nothing) Then
                    strBuilder &= "The Food Subcategory is associated to the Inventory Product: " & objProduct.Name
                    If objProduct.CAPWarehouseID IsNot Nothing AndAlso objProduct.CAPWarehouseID.Trim.Length > 0 Then
                        strBuilder &= " the CAP # is " & objProduct.CAPWarehouseID
                    End If
                    strBuilder &= "." & vbCrLf
                End If

                'Is the FS aprt of the Minimum Inventory Profile or Vendor Price Survey?
                Dim intHasMinInventory As Integer = VendorMinimumInventory.SearchVendorPriceSurveyAndMinimumInventoryDefintion(m_FoodSubcategoryID)

                If intHasMinInventory > 0 Then
                    strBuilder &= "The Food Subcategory is currently apart of the Minimum Inventory or Price Survey defintion in " & intHasMinInventory & " Peer Group(s)."
                End If
            End If

            ' Every finding ends with a line break except the peer-group one, so after that
            ' finding the question follows on the same line.
            If strBuilder.Length > 0 Then
                strBuilder &= " Do you want to continue with the save operation?"
            End If

            If (strBuilder.Length > 0) Then
                ShowMessageBox(strBuilder,
                           "Authorization Timeframe Confirmation",
                           MessageBoxButton.YesNo,
                           MessageBoxImage.Question, AddressOf ContinueSaveOperation, False)
            Else
                ' With no conflicts, the save continues as if Yes had been pressed.
                ContinueSaveOperation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.Yes))
            End If

        End If

    End Sub

    Private Sub ContinueSaveOperation(Param As MessageBoxButtonPressedEventArgs)

        ' Any other result leaves the popup open with the entered values.
        If Param.Result = MessageBoxResult.Yes Then
            'After Save function is completed, then this form, along with the ShowPopup property will be set
            '  to false.  The Addition or Modification page calling this page/popup will need to intialize 
            '  this property to true and pass the appropriate dates for validation.

            ClearAllValidationErrors()
            ' Handlers run before the popup closes, so they still see the entered dates and RFO.
            RaiseEvent OKCommand()
            Me.ShowPopup = False

            'Turns on the Validation Error Summary.
            Me.IsValidationErrorSummaryVisible = True

        End If
    End Sub

End Class
