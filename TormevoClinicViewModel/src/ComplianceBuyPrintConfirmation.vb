' Drives the print-confirmation popup and the reprint screen for compliance-buy food instruments.
' ComplianceBuyPrintConfirmation holds a serial-number range, a mock participant and optionally a
' VendorFoodInstrumentGeneration. Its commands print a register PDF, reset that generation screen,
' or navigate to a new RePrintComplianceBuyFoodInstruments built from the same range. The reprint
' view model loads matching instruments into ComplianceBuyFoodInstrumenttoReprint rows and lets
' the user search another range and tick rows. It then saves the rows, regenerates and prints the
' ticked ones, and shows a fresh confirmation popup for the new range. Navigation is requested by
' publishing NavigationManagerNavigateEvent through the event aggregator.
Imports Tormevo.Framework
Imports System.Windows.Input
Imports System.Collections.ObjectModel
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.ProxyService
Imports Tormevo.Model
Imports Tormevo.Logging
Partial Public Class ComplianceBuyPrintConfirmation
    Inherits ViewModelBase

    Private m_ShowPopup As Boolean
    Private m_IsCustomContentOpen As Boolean
    Private m_IsPopupClose As Boolean
    Private m_IsPopupResultValid As Boolean
    ''' <summary>
    ''' Range of the instruments just printed, used for the register and for the reprint screen.
    ''' These setters raise no change notification, so later changes are not pushed to the view.
    ''' </summary>
    Private m_StartingSerialNumber As Long
    Private m_EndingSerialNumber As Long
    ''' <summary>
    ''' Optional. Print on the reprint screen passes Nothing here. OnOk, OnReprint and
    ''' OnPrintRegister each branch on whether it is set.
    ''' </summary>
    Private m_VendorFoodInstrumentGeneration As VendorFoodInstrumentGeneration


#Region "Properties"
    ''' <summary>
    ''' Setting this raises change notification and also marks the page dirty, even when the popup
    ''' is being closed.
    ''' </summary>
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
            PageIsDirty = True
        End Set
    End Property

    Public Property VendorFoodInstrumentGeneration() As VendorFoodInstrumentGeneration
        Get
            Return m_VendorFoodInstrumentGeneration
        End Get
        Set(value As VendorFoodInstrumentGeneration)
            m_VendorFoodInstrumentGeneration = value
        End Set
    End Property

    Public Property IsPopupClose As Boolean
        Get
            Return m_IsPopupClose
        End Get
        Set(value As Boolean)
            m_IsPopupClose = value
            RaisePropertyChanged("IsPopupClose")
            PageIsDirty = True
        End Set
    End Property

    Public Property IsPopupResultValid As Boolean
        Get
            Return m_IsPopupResultValid
        End Get
        Set(value As Boolean)
            m_IsPopupResultValid = value
            RaisePropertyChanged("IsPopupResultValid")
            PageIsDirty = True
        End Set
    End Property

    Public Property StartingSerialNumber As Long
        Get
            Return m_StartingSerialNumber
        End Get
        Set(value As Long)
            m_StartingSerialNumber = value
        End Set
    End Property

    Public Property EndingSerialNumber As Long
        Get
            Return m_EndingSerialNumber
        End Get
        Set(value As Long)
            m_EndingSerialNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by m_MockParticipant, which is declared at the end of the class. Setting it raises
    ''' change notification.
    ''' </summary>
    Public Property MockParticipant As Tormevo.Model.MockParticipant
        Get
            Return m_MockParticipant
        End Get
        Set(value As Tormevo.Model.MockParticipant)
            m_MockParticipant = value
            RaisePropertyChanged("MockParticipant")
        End Set
    End Property

#End Region
#Region "Commands"
    ''' <summary>
    ''' Each read wraps the handler in a new RelayCommand instead of caching one.
    ''' </summary>
    Public ReadOnly Property OkCommand As ICommand
        Get
            Dim _CreateCommand As New Action(Of Object)(AddressOf OnOk)
            Return New RelayCommand(_CreateCommand)
        End Get
    End Property

    Public ReadOnly Property ReprintCommand As ICommand
        Get
            Dim _CreateCommand As New Action(Of Object)(AddressOf OnReprint)
            Return New RelayCommand(_CreateCommand)
        End Get
    End Property

    Public ReadOnly Property PrintRegisterCommand As ICommand
        Get
            Dim _CreateCommand As New Action(Of Object)(AddressOf OnPrintRegister)
            Return New RelayCommand(_CreateCommand)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Dim _CreateCommand As New Action(Of Object)(AddressOf OnCancel)
            Return New RelayCommand(_CreateCommand)
        End Get
    End Property

    Private Sub OnPrintRegister(Value As Object)
        ' Without a generation screen, a temporary VendorFoodInstrumentGeneration carries only the
        ' serial range, so the register can still be produced for it.
        Dim foodInstrumentGeneration As VendorFoodInstrumentGeneration = Me.VendorFoodInstrumentGeneration
        If foodInstrumentGeneration Is Nothing Then
            foodInstrumentGeneration = New VendorFoodInstrumentGeneration
            With foodInstrumentGeneration
                .StartingSerialNumber = StartingSerialNumber
                .EndingSerialNumber = EndingSerialNumber
            End With
        End If
        ' The register is built as a byte buffer and written to isolated storage with a .pdf
        ' extension. The stored path is then handed to the printer helper.
        Dim pdfBuffer = Worksheets.PrintComplianceBuyRegister(foodInstrumentGeneration)
        Dim fileStorage As New FileStorage()
        Dim pdfPath As String = fileStorage.ImportBytesToIsolatedStorageFile(pdfBuffer, ".pdf")
        ' Only opening the document is guarded. A failure there is logged and shown as a warning
        ' status message. Errors from building or storing the PDF propagate to the caller.
        Try
            RawPrinterHelper.OpenToPrintDocument(pdfPath)
        Catch ex As Exception
            ExceptionLog.AddEntry("PDF Preview Error", ex)
            PostStatusMessage(StringTable.ConfigurationSettings.ErrorMessages.ErrorDisplayingPDF, StatusMessageTypeEnum.Warning)
        End Try
    End Sub

    Private Sub OnReprint(Value As Object)
        Dim mockParticipantClinic As Tormevo.Model.Clinic
        Dim reprintComplianceBuyFoodInstrumentsVM As RePrintComplianceBuyFoodInstruments
        ' The clinic comes from the generation screen when there is one. Otherwise it is looked up
        ' by the mock participant's ClinicID, so MockParticipant must be set in that case.
        If Me.VendorFoodInstrumentGeneration IsNot Nothing Then
            ' The generation screen is marked clean before navigating away from it.
            Me.VendorFoodInstrumentGeneration.PageIsDirty = False
            mockParticipantClinic = Me.VendorFoodInstrumentGeneration.GetMockParticipantClinic
        Else
            mockParticipantClinic = Tormevo.Model.Clinic.GetClinicByID(MockParticipant.ClinicID)
        End If
        ' The reprint view model loads the instruments for StartingSerialNumber to
        ' EndingSerialNumber in its constructor, so its list is filled before the view is shown.
        reprintComplianceBuyFoodInstrumentsVM = New RePrintComplianceBuyFoodInstruments(StartingSerialNumber, EndingSerialNumber, MockParticipant, mockParticipantClinic)
        Dim vNavMgrNavigationPayload As NavMgrNavigationPayload
        vNavMgrNavigationPayload = New NavMgrNavigationPayload
        vNavMgrNavigationPayload.View = "RePrintComplianceBuyFoodInstruments"
        vNavMgrNavigationPayload.ViewModel = reprintComplianceBuyFoodInstrumentsVM
        ' Publishing the payload, which carries the view name and its view model, asks the
        ' navigation handler to show the reprint screen.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)().Publish(vNavMgrNavigationPayload)
    End Sub

    Private Sub OnOk(value As Object)
        ' Without a generation screen, OK moves straight on to the reprint screen. With one, OK
        ' clears its selected participant, its three instrument lists and its serial range, marks
        ' it clean and re-initializes it, so the next compliance buy starts empty.
        If m_VendorFoodInstrumentGeneration Is Nothing Then
            OnReprint(Nothing)
            ShowPopup = False
        Else
            m_VendorFoodInstrumentGeneration.SelectedFictionalParticipant = Nothing
            m_VendorFoodInstrumentGeneration.VendorManualFoodInstrumentsList.Clear()
            m_VendorFoodInstrumentGeneration.FoodInstrumentDetailList.Clear()
            m_VendorFoodInstrumentGeneration.FoodInstrumentList.Clear()
            m_VendorFoodInstrumentGeneration.StartingSerialNumber = 0
            m_VendorFoodInstrumentGeneration.EndingSerialNumber = 0
            m_VendorFoodInstrumentGeneration.PageIsDirty = False
            m_VendorFoodInstrumentGeneration.Initialize()
            ShowPopup = False
        End If


    End Sub


#End Region

    ''' <summary>
    ''' The generation argument is stored in the field directly. MockParticipant goes through its
    ''' setter and so raises change notification.
    ''' </summary>
    Public Sub New(ByVal StartingSerialNumber As Long, EndingSerialNumber As Long, mockParticipant As Tormevo.Model.MockParticipant, vendorFoodInstrumentGeneration As VendorFoodInstrumentGeneration)
        m_VendorFoodInstrumentGeneration = vendorFoodInstrumentGeneration
        Me.StartingSerialNumber = StartingSerialNumber
        Me.EndingSerialNumber = EndingSerialNumber
        Me.MockParticipant = mockParticipant
    End Sub
    ''' <summary>
    ''' Leaves every field at its default: range 0 to 0, no participant and no generation screen.
    ''' </summary>
    Public Sub New()

    End Sub
    Private m_MockParticipant As Tormevo.Model.MockParticipant
End Class

''' <summary>
''' Reprint screen. It holds a serial range and a mock participant, lists the instruments in that
''' range as selectable rows, and prints the ticked ones after regenerating them.
''' </summary>
Public Class RePrintComplianceBuyFoodInstruments
    Inherits ViewModelBase

    Private m_SearchResults As IList(Of FoodInstrument)
    ''' <summary>
    ''' Computed from the row list. It is not refreshed automatically, so Search raises its change
    ''' notification by hand after replacing the list.
    ''' </summary>
    Public ReadOnly Property AreResultsAvailable As Boolean
        Get
            If ComplianceBuyFoodInstrumentsToPrintList.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Range of the instruments currently listed. It is set by the constructor, by a valid Search,
    ''' and by Print to the regenerated range.
    ''' </summary>
    Private m_StartingSerialNumber As Long?
    Public Property StartingSerialNumber() As Long?
        Get
            Return m_StartingSerialNumber
        End Get
        Set(value As Long?)
            m_StartingSerialNumber = value
        End Set
    End Property

    Private m_EndingSerialNumber As Long?
    Public Property EndingSerialNumber() As Long?
        Get
            Return m_EndingSerialNumber
        End Get
        Set(value As Long?)
            m_EndingSerialNumber = value
        End Set
    End Property

    Private m_PopupPrintConfirmationVM As ComplianceBuyPrintConfirmation
    Public Property PopupPrintConfirmationVM As ComplianceBuyPrintConfirmation
        Get
            Return m_PopupPrintConfirmationVM
        End Get
        Set(value As ComplianceBuyPrintConfirmation)
            m_PopupPrintConfirmationVM = value
            RaisePropertyChanged("PopupPrintConfirmationVM")
        End Set
    End Property

    Private m_ComplianceBuyFoodInstrumentsToReprintList As ObservableCollection(Of ComplianceBuyFoodInstrumenttoReprint)
    Public Property ComplianceBuyFoodInstrumentsToPrintList() As ObservableCollection(Of ComplianceBuyFoodInstrumenttoReprint)
        Get
            Return m_ComplianceBuyFoodInstrumentsToReprintList
        End Get
        Set(value As ObservableCollection(Of ComplianceBuyFoodInstrumenttoReprint))
            m_ComplianceBuyFoodInstrumentsToReprintList = value
            RaisePropertyChanged("ComplianceBuyFoodInstrumentsToPrintList")
        End Set
    End Property

    ''' <summary>
    ''' Search input. Each set runs Validate for this property before notifying, so errors show as
    ''' soon as the value changes.
    ''' </summary>
    Private m_SearchFromSerialNumber As Long?
    Public Property SearchFromSerialNumber() As Long?
        Get
            Return m_SearchFromSerialNumber
        End Get
        Set(value As Long?)
            m_SearchFromSerialNumber = value
            Validate("SearchFromSerialNumber")
            RaisePropertyChanged("SearchFromSerialNumber")
        End Set
    End Property

    Private m_SearchToSerialNumber As Long?
    Public Property SearchToSerialNumber() As Long?
        Get
            Return m_SearchToSerialNumber
        End Get
        Set(value As Long?)
            m_SearchToSerialNumber = value
            Validate("SearchToSerialNumber")
            RaisePropertyChanged("SearchToSerialNumber")
        End Set
    End Property

    Private m_MockParticipant As Tormevo.Model.MockParticipant
    Public Property MockParticipant As Tormevo.Model.MockParticipant
        Get
            Return m_MockParticipant
        End Get
        Set(value As Tormevo.Model.MockParticipant)
            m_MockParticipant = value
            RaisePropertyChanged("MockParticipant")
        End Set
    End Property

    ''' <summary>
    ''' Clinic passed on to the printer together with the mock participant's instruments.
    ''' </summary>
    Public Property MockParticipantClinic As Tormevo.Model.Clinic

    ''' <summary>
    ''' Gets the command for handling Search
    ''' </summary>
    ''' <returns>
    ''' ICommand 
    ''' </returns>
    Public ReadOnly Property SearchCommand As ICommand
        Get
            Dim _CreateCommand As New Action(Of Object)(AddressOf Search)
            Return New RelayCommand(_CreateCommand)
        End Get
    End Property

    Public ReadOnly Property PrintCommand As ICommand
        Get
            Dim _CreateCommand As New Action(Of Object)(AddressOf Print)
            Return New RelayCommand(_CreateCommand)
        End Get
    End Property

    Public ReadOnly Property CancelRePrintCommand As ICommand
        Get
            Dim _CreateCommand As New Action(Of Object)(AddressOf Cancel)
            Return New RelayCommand(_CreateCommand)
        End Get
    End Property

    ''' <summary>
    ''' CheckPreSaveValidation validates any search field not yet validated. If an error remains,
    ''' the method returns without touching the list or the range.
    ''' </summary>
    Private Sub Search(Value As Object)
        CheckPreSaveValidation()
        If IsValid Then
            ClearAllValidationErrors()
            ' With both bounds set, they become the current range and the list is reloaded.
            ' Otherwise the range 0 to 0 is queried and the stored range is left unchanged.
            If SearchFromSerialNumber.HasValue AndAlso SearchToSerialNumber.HasValue Then
                StartingSerialNumber = SearchFromSerialNumber.Value
                EndingSerialNumber = SearchToSerialNumber.Value
                ComplianceBuyFoodInstrumentsToPrintList = GetComplianceBuyFoodInstrumenttoReprint(StartingSerialNumber.Value, EndingSerialNumber.Value)
            Else
                ComplianceBuyFoodInstrumentsToPrintList = GetComplianceBuyFoodInstrumenttoReprint(0, 0)
            End If
        Else
            Return
        End If

        ' An empty result only posts a status message; the empty list still replaces the old one.
        If ComplianceBuyFoodInstrumentsToPrintList.Count <= 0 Then
            PostStatusMessage(StringTable.Food.FoodInstrument.PromptMessages.NoResultsMessage)
        End If
        RaisePropertyChanged("AreResultsAvailable")
    End Sub

    ''' <summary>
    ''' Every row is written back. Ticked instruments get the creation status at index 3 of
    ''' ConfigurationVM.FICreationStatuses, and unticked ones get today's print date. Nothing is
    ''' saved unless at least one row is ticked.
    ''' </summary>
    Private Sub Print(Value As Object)
        Dim selectedFoodInstruments As List(Of FoodInstrument) = New List(Of FoodInstrument)()
        Dim regeneratedFoodInstruments As List(Of FoodInstrument) = New List(Of FoodInstrument)()
        Dim unselectedFoodInstruments = New List(Of FoodInstrument)()
        For Each vCBFood As ComplianceBuyFoodInstrumenttoReprint In ComplianceBuyFoodInstrumentsToPrintList
            If vCBFood.IsSelectedFoodInstrument Then
                Dim vFI As FoodInstrument
                vFI = vCBFood.FoodInstrumentToReprint
                vFI.ctFICreationStatusID = ConfigurationVM.FICreationStatuses(3).ID
                selectedFoodInstruments.Add(vFI)
            Else
                vCBFood.FoodInstrumentToReprint.PrintDate = TormevoDate.Today
                unselectedFoodInstruments.Add(vCBFood.FoodInstrumentToReprint)
            End If
        Next
        If selectedFoodInstruments.Count > 0 Then
            ' Unticked instruments are saved before ticked ones. The ticked list is then passed to
            ' GenerateFoodInstrumentForComplianceBuy, which uses the overload taking the
            ' disconnected server ID when offline.
            FoodIssuance.SaveOrUpdateFoodInstrumentsList(unselectedFoodInstruments)
            FoodIssuance.SaveOrUpdateFoodInstrumentsList(selectedFoodInstruments)
            Dim StartingAndEndingSerialNumbers As String

            If DisconnectedParameters.Online Then
                StartingAndEndingSerialNumbers = Model.ComplianceBuy.GenerateFoodInstrumentForComplianceBuy(selectedFoodInstruments, False)
            Else
                StartingAndEndingSerialNumbers = Model.ComplianceBuy.GenerateFoodInstrumentForComplianceBuy(DisconnectedParameters.DisconnectedServerID, selectedFoodInstruments, False)
            End If

            ' The result is read as "start-end". For "1200-1204" the split gives 1200 and 1204,
            ' while a single number such as "1200" makes both bounds 1200. A part that is not
            ' numeric makes Long.Parse throw.
            Dim SerialNumbers As String() = StartingAndEndingSerialNumbers.Split("-"c)

            StartingSerialNumber = Long.Parse(SerialNumbers.First())
            EndingSerialNumber = Long.Parse(SerialNumbers.Last())
            ' The newly generated instruments are reloaded by that range with the same status
            ' arguments GetSearchResults uses. They are then printed with the mock participant and
            ' clinic.
            regeneratedFoodInstruments = FoodIssuance.GetFoodInstrumentsBySerialNumberRangeandFICreationStatus(StartingSerialNumber.Value, EndingSerialNumber.Value, 3, True)
            Dim vPrint1 As New CheckProcess
            vPrint1.PrintMockParticipantFoodInstrumentsAndCashValueVouchers(regeneratedFoodInstruments, MockParticipant, MockParticipantClinic)
            ' The popup gets the new range and no generation screen. Its OK and Reprint therefore
            ' lead to a reprint screen for this range, and its register uses a temporary
            ' generation that holds the range.
            Dim vfic1 As New ComplianceBuyPrintConfirmation(StartingSerialNumber.Value, EndingSerialNumber.Value, MockParticipant, Nothing)
            vfic1.ShowPopup = True
            PopupPrintConfirmationVM = vfic1
        Else
            ' With no ticked row, only an information message box is shown and nothing is saved.
            ShowMessageBox(StringTable.Food.FoodInstrument.PromptMessages.SelectFItoPrint,
                       "No Food Instrument Selected",
                       MessageBoxButton.OK,
                       MessageBoxImage.Information, Nothing, False)
        End If
    End Sub

    Private Sub Cancel(Value As Object)

        ' The answer arrives in the MessageBoxOkcancel callback rather than being returned here.
        ShowMessageBox(StringTable.Food.FoodInstrument.PromptMessages.ExitReprintScreen,
                       "Cancel",
                       MessageBoxButton.YesNo, MessageBoxImage.Question, Nothing,
                       AddressOf MessageBoxOkcancel, False, False)
    End Sub

    Private Sub MessageBoxOkcancel(Param As MessageBoxButtonPressedEventArgs)
        ' Only Yes leaves the screen, and only the view name is published, with no view model.
        If Param.Result = MessageBoxResult.Yes Then
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)().Publish("VendorFoodInstrumentGeneration")
        End If
    End Sub

    ''' <summary>
    ''' Fetch the structure information on foodinstruments to print later
    ''' </summary>
    ''' <returns>Formatted list for screen.</returns>
    Private Function GetComplianceBuyFoodInstrumenttoReprint(ByVal startingSerialNumber As Long, endingSerialNumber As Long) As ObservableCollection(Of ComplianceBuyFoodInstrumenttoReprint)
        ' Only instruments with a ManualTemplate become rows. Each row starts unticked and shows
        ' the instrument's creation status name and template name.
        Dim relatedFoodInstruments As IList(Of FoodInstrument) = New List(Of FoodInstrument)
        Dim CBFoodInstrumenttoPrintList As New ObservableCollection(Of ComplianceBuyFoodInstrumenttoReprint)


        relatedFoodInstruments = GetSearchResults(startingSerialNumber, endingSerialNumber)
        For Each fi As FoodInstrument In relatedFoodInstruments
            If fi.ManualTemplate IsNot Nothing Then
                Dim CBFoodInstrumentReprint = New ComplianceBuyFoodInstrumenttoReprint
                With CBFoodInstrumentReprint
                    .FoodInstrumentToReprint = fi
                    .IsSelectedFoodInstrument = False
                    .FICreationStatus = fi.FICreationStatus.Name
                    .FoodInstrumentType = fi.ManualTemplate.Name
                    ' If any detail's subcategory is a fruit-and-vegetable cash value, the suffix
                    ' is added once and the loop stops. For example, template "Manual A" with two
                    ' such details shows "Manual A _ Cash Value Voucher".
                    For Each fid As FoodInstrumentDetail In fi.FoodInstrumentDetails
                        If fid.FoodSubcategory.IsFruitAndVegetablesCashValue Then
                            .FoodInstrumentType &= " _ Cash Value Voucher"
                            Exit For
                        End If
                    Next
                End With
                CBFoodInstrumenttoPrintList.Add(CBFoodInstrumentReprint)
            End If
        Next
        Return CBFoodInstrumenttoPrintList
    End Function
    Private Function GetSearchResults(ByVal StartingSerialNumber As Long, ByVal EndingSerialNumber As Long) As IList(Of FoodInstrument)

        ' The status argument 3 and the True flag are passed through unchanged. Print reloads
        ' regenerated instruments with the same pair.
        Return FoodIssuance.GetFoodInstrumentsBySerialNumberRangeandFICreationStatus(StartingSerialNumber, EndingSerialNumber, 3, True)

    End Function


    ''' <summary>
    ''' Clears earlier errors for this property and rechecks it. The from field must have a value.
    ''' The to field must have a value and must not be below the from field.
    ''' </summary>
    Private Sub Validate(ByVal propertyName As String)

        ClearValidationErrors(propertyName)
        IsValidationErrorSummaryVisible = False

        If propertyName = "SearchFromSerialNumber" Then
            If Not SearchFromSerialNumber.HasValue Then
                AddValidationError(propertyName, StringTable.ComplianceBuy.ValidationErrorMessages.StartingSerialNumberInvalid, MessageType.Erratum)
            End If
        End If

        If propertyName = "SearchToSerialNumber" Then
            If Not SearchToSerialNumber.HasValue Then
                AddValidationError(propertyName, StringTable.ComplianceBuy.ValidationErrorMessages.EndingSerialNumber, MessageType.Erratum)
            ElseIf SearchToSerialNumber < SearchFromSerialNumber Then
                AddValidationError(propertyName, StringTable.ComplianceBuy.ValidationErrorMessages.EndingSerialNumberNotGreater, MessageType.Erratum)
            End If
        End If


        ' ValidationErrors spans all properties, so the summary stays visible while the other
        ' search field still has an error.
        If (ValidationErrors.Count = 0) Then
            IsValidationErrorSummaryVisible = False
        Else
            IsValidationErrorSummaryVisible = True
        End If

        RaisePropertyChanged(propertyName)


    End Sub

    ''' <summary>
    ''' The range arrives as non-null Long values, so the .Value calls below always have a value.
    ''' The list is loaded immediately for that range.
    ''' </summary>
    Public Sub New(ByVal startingSerialNumber As Long, endingSerialNumber As Long, mockParticipant As Tormevo.Model.MockParticipant, Clinic As Tormevo.Model.Clinic)
        Me.StartingSerialNumber = startingSerialNumber
        Me.EndingSerialNumber = endingSerialNumber
        Me.MockParticipant = mockParticipant
        MockParticipantClinic = Clinic
        If ComplianceBuyFoodInstrumentsToPrintList Is Nothing Then
            ComplianceBuyFoodInstrumentsToPrintList = New ObservableCollection(Of ComplianceBuyFoodInstrumenttoReprint)
        End If
        ComplianceBuyFoodInstrumentsToPrintList = GetComplianceBuyFoodInstrumenttoReprint(Me.StartingSerialNumber.Value, Me.EndingSerialNumber.Value)

    End Sub

    ''' <summary>
    ''' Fields the user never edited have not been validated yet. This forces their check, so Search
    ''' rejects empty inputs.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        If Not HasBeenValidated("SearchFromSerialNumber") Then
            Validate("SearchFromSerialNumber")
        End If
        If Not HasBeenValidated("SearchToSerialNumber") Then
            Validate("SearchToSerialNumber")
        End If

    End Sub

End Class
''' <summary>
''' One selectable row of the reprint list. It has no change notification, and Print reads
''' IsSelectedFoodInstrument and FoodInstrumentToReprint back directly.
''' </summary>
Public Class ComplianceBuyFoodInstrumenttoReprint

    Public Sub New()

    End Sub

    Private m_FoodInstrumentToReprint As FoodInstrument
    Public Property FoodInstrumentToReprint As FoodInstrument
        Get
            Return m_FoodInstrumentToReprint
        End Get
        Set(value As FoodInstrument)
            m_FoodInstrumentToReprint = value
        End Set
    End Property

    Private m_IsSelectedFoodInstrument As Boolean
    Public Property IsSelectedFoodInstrument() As Boolean
        Get
            Return m_IsSelectedFoodInstrument
        End Get
        Set(value As Boolean)
            m_IsSelectedFoodInstrument = value
        End Set
    End Property

    Private m_FoodInstrumentType As String
    Public Property FoodInstrumentType() As String
        Get
            Return m_FoodInstrumentType
        End Get
        Set(value As String)
            m_FoodInstrumentType = value
        End Set
    End Property

    Private m_FICreationStatus As String
    Public Property FICreationStatus As String
        Get
            Return m_FICreationStatus
        End Get
        Set(ByVal value As String)
            m_FICreationStatus = value
        End Set
    End Property

End Class
