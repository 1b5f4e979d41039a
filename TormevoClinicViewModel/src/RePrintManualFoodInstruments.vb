' Lets staff find unused manual food instruments in a serial-number range, tick the ones to
' reprint, and regenerate and print them. A search runs on a background task and wraps each
' matching instrument in a ManualFoodInstrumenttoReprint row. Print then splits those rows by
' their checkbox. It saves both groups, regenerates the ticked serial numbers, prints the result
' and opens a PrintConfirmation popup. That popup's register event opens a report viewer, and its
' parameters are kept in m_ReportParameters for the later Yes/No register prompt.
' Starting/EndingSerialNumber hold the active range; SearchFrom/ToSerialNumber are only the user's
' search inputs.
Imports Tormevo.Framework
Imports Tormevo.Model
Imports Tormevo.Model.Lookup

Public Class RePrintManualFoodInstruments
    Inherits ViewModelBase
    ''' <summary>
    ''' Active range: the constructor's arguments, then a search where both bounds are filled, then
    ''' the first and last serial numbers Print regenerated.
    ''' </summary>
    Dim m_StartingSerialNumber As Nullable(Of Long)
    Dim m_EndingSerialNumber As Nullable(Of Long)

    Dim m_PopupPrintConfirmationVM As PrintConfirmation
    Dim m_ManualFoodInstrumentsToReprintList As ThreadSafeObservableCollection(Of ManualFoodInstrumenttoReprint)
    Dim m_SearchFromSerialNumber As Nullable(Of Long)
    Dim m_SearchToSerialNumber As Nullable(Of Long)
    ''' <summary>
    ''' Filled once in the constructor before the first lookup; GetManualFoodInstrumentToReprint
    ''' resolves template names from it, so it must be loaded before any rows are built.
    ''' </summary>
    ReadOnly m_ManualTemplatesList As IList(Of ManualTemplate)
    ''' <summary>
    ''' Stays Nothing until OnDisplayRegisterReport runs; the No branch of OnCancelGenerateManualFIs
    ''' reads it, so that branch depends on the register report having been opened first.
    ''' </summary>
    Dim m_ReportParameters As ReportParameters = Nothing

    Private m_GenerateManualFIs As ReportViewerControl
    ''' <summary>
    ''' Computed from the list with no backing field, so OnThreadedSearch raises its change notice
    ''' by hand after replacing the list.
    ''' </summary>
    Public ReadOnly Property AreResultsAvailable() As Boolean
        Get
            If ManualFoodInstrumentsToPrintList.Count > 0 Then
                Return True
            Else
                Return False
            End If

        End Get
    End Property

    Public Property StartingSerialNumber() As Nullable(Of Long)
        Get
            Return m_StartingSerialNumber
        End Get
        Set(ByVal value As Nullable(Of Long))
            m_StartingSerialNumber = value
        End Set
    End Property
    Public Property EndingSerialNumber() As Nullable(Of Long)
        Get
            Return m_EndingSerialNumber
        End Get
        Set(ByVal value As Nullable(Of Long))
            m_EndingSerialNumber = value
        End Set
    End Property

    Public Property SearchFromSerialNumber() As Nullable(Of Long)
        Get
            Return m_SearchFromSerialNumber
        End Get
        Set(ByVal value As Nullable(Of Long))
            m_SearchFromSerialNumber = value
            RaisePropertyChanged("SearchFromSerialNumber")
        End Set
    End Property
    Public Property PopupPrintConfirmationVM() As PrintConfirmation

        Get
            Return m_PopupPrintConfirmationVM
        End Get
        Set(ByVal value As PrintConfirmation)
            m_PopupPrintConfirmationVM = value
            RaisePropertyChanged("PopupPrintConfirmationVM")
        End Set
    End Property

    Public Property ManualFoodInstrumentsToPrintList() As ThreadSafeObservableCollection(Of ManualFoodInstrumenttoReprint)
        Get
            Return m_ManualFoodInstrumentsToReprintList

        End Get
        Set(ByVal value As ThreadSafeObservableCollection(Of ManualFoodInstrumenttoReprint))
            m_ManualFoodInstrumentsToReprintList = value
            RaisePropertyChanged("ManualFoodInstrumentsToPrintList")
        End Set
    End Property

    Public Property SearchToSerialNumber() As Nullable(Of Long)
        Get
            Return m_SearchToSerialNumber
        End Get
        Set(ByVal value As Nullable(Of Long))
            m_SearchToSerialNumber = value
            ' Validating before the change notice lets the bound field show the missing-bound
            ' error as soon as the value is set or cleared.
            Me.Validate("SearchToSerialNumber")
            RaisePropertyChanged("SearchToSerialNumber")
        End Set
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean
        Get
            Return SecurityManager.IsReadOnly(SecuredOperationIdentifiers.GenerateManualFoodInstruments, False)

        End Get
    End Property
    Public ReadOnly Property IsPrintEnabled() As Boolean
        Get
            Return SecurityManager.HasAccess(SecuredOperationIdentifiers.PrintFI, True)
        End Get
    End Property
    ''' <summary>
    ''' Always reports False, and the setter discards whatever is assigned.
    ''' </summary>
    Public Overrides Property PageIsReadOnly() As Boolean
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Each read returns a new RelayCommand; the commands keep no state of their own, so this only
    ''' costs an allocation.
    ''' </summary>
    Public ReadOnly Property SearchCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf Search)
        End Get
    End Property


    Public ReadOnly Property PrintCommand() As System.Windows.Input.ICommand
        Get
            ' The can-execute check asks SecurityManager for update access on
            ' GenerateManualFoodInstruments, which gates printing independently of IsPrintEnabled.
            Return New RelayCommand(AddressOf Print, Function() SecurityManager.HasUpdateAccess(SecuredOperationIdentifiers.GenerateManualFoodInstruments, True))

        End Get

    End Property

    ''' <summary>
    ''' Dont print any thing when user press on cancel button
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>

    Public ReadOnly Property CancelRePrintCommand() As System.Windows.Input.ICommand
        Get
            Return (New RelayCommand(AddressOf Cancel))
        End Get
    End Property

    Public Property GenerateManualFIs() As ReportViewerControl
        Get
            Return m_GenerateManualFIs
        End Get
        Set(ByVal value As ReportViewerControl)
            m_GenerateManualFIs = value
            RaisePropertyChanged("GenerateManualFIs")
        End Set
    End Property

    Private Sub Search(ByVal Value As Object)
        ' IsPageLoading is set here on the calling thread and cleared at the end of
        ' OnThreadedSearch, so the busy state covers the whole background query.
        IsPageLoading = True
        StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedSearch, Value))
    End Sub

    Private Sub OnThreadedSearch(ByVal Obj As Object)
        ' Rebuilds validation before the query. Example: From = 500 with To empty gives an
        ' EmptyEndingSerialNumber error, IsValid is False, and the list keeps its previous
        ' contents.
        CheckPreSaveValidation()
        If IsValid Then

            ' A missing bound is passed as 0; the data call decides how 0 is read. Only a search
            ' with both bounds also moves the active Starting/EndingSerialNumber range.
            If SearchFromSerialNumber.HasValue = True AndAlso SearchToSerialNumber.HasValue = True Then

                StartingSerialNumber = SearchFromSerialNumber.Value
                EndingSerialNumber = SearchToSerialNumber.Value
                ManualFoodInstrumentsToPrintList = GetManualFoodInstrumentToReprint(SearchFromSerialNumber.Value, SearchToSerialNumber.Value)
            ElseIf SearchFromSerialNumber.HasValue = True Then
                ManualFoodInstrumentsToPrintList = GetManualFoodInstrumentToReprint(SearchFromSerialNumber.Value, 0)

            ElseIf SearchToSerialNumber.HasValue = True Then
                ManualFoodInstrumentsToPrintList = GetManualFoodInstrumentToReprint(0, SearchToSerialNumber.Value)
            Else
                ManualFoodInstrumentsToPrintList = GetManualFoodInstrumentToReprint(0, 0)
            End If

        End If
        ' This runs even when validation failed, so an invalid search over an already empty list
        ' still posts the no-results message.
        If ManualFoodInstrumentsToPrintList.Count <= 0 Then
            PostStatusMessage(StringTable.Food.FoodInstrument.PromptMessages.NoResultsMessage)

        End If
        RaisePropertyChanged("AreResultsAvailable")
        IsPageLoading = False
    End Sub

    Private Sub Print(ByVal Value As Object)
        Dim fisSelectedListForGeneration As New List(Of FoodInstrument)()
        Dim GeneratedFoodInstrumentsList As List(Of FoodInstrument)
        Dim fisNotSelectedListForNoGeneration As New List(Of FoodInstrument)()

        ' Every row lands in exactly one of the two lists, so both database saves below together
        ' cover the whole displayed result.
        For Each imfi As ManualFoodInstrumenttoReprint In ManualFoodInstrumentsToPrintList

            ' Create list of selected food instruments

            If imfi.IsSelectedFoodInstrument = True Then
                Dim updateimfiStauts As FoodInstrument = imfi.FoodInstrumentToReprint

                ' Ticked rows take the ID of the entry at index 3 of
                ' ConfigurationVM.FICreationStatuses. Unticked rows instead become Printed with
                ' today's print date.
                updateimfiStauts.ctFICreationStatusID = ConfigurationVM.FICreationStatuses(3).ID
                fisSelectedListForGeneration.Add(updateimfiStauts)

            Else
                ' else list of not selected food instruments
                imfi.FoodInstrumentToReprint.ctFICreationStatusID = FoodInstrumentCreationStatus.Printed
                imfi.FoodInstrumentToReprint.PrintDate = TormevoDate.Today
                fisNotSelectedListForNoGeneration.Add(imfi.FoodInstrumentToReprint)

            End If
        Next

        ' For those Items that are selected 

        If fisSelectedListForGeneration.Count > 0 Then

            ' This section update those not selected items in DB
            FoodIssuance.SaveOrUpdateFoodInstrumentsList(fisNotSelectedListForNoGeneration)

            ' This section update those selected items in DB
            FoodIssuance.SaveOrUpdateFoodInstrumentsList(fisSelectedListForGeneration)


            ' Generate those selected FIs
            Dim ListOFflags As List(Of Decimal) = fisSelectedListForGeneration.Select(Function(_FI As FoodInstrument) _FI.SerialNumber).ToList()

            Dim manualfis As New GenerateManualFoodInstruments()
            GeneratedFoodInstrumentsList = manualfis.GenerateManualFoodInstruments(ListOFflags)

            ' Get to Print Register for the new generated selected items in ManualFoodInstrumentsToPrintList 
            StartingSerialNumber = Long.Parse(GeneratedFoodInstrumentsList.Select(Function(_FI As FoodInstrument) _FI.SerialNumber).First().ToString())
            EndingSerialNumber = Long.Parse(GeneratedFoodInstrumentsList.Select(Function(_FI As FoodInstrument) _FI.SerialNumber).Last().ToString())

            Dim checkprocess As New CheckProcess
            ' Printing happens before UpdatePrintDates, so print dates are only written after the
            ' print call returns without an exception.
            checkprocess.PrintFoodInstrumentsAndCashValueVouchers(GeneratedFoodInstrumentsList, Nothing, Tormevo.Model.Clinic.Current)
            ' update Print date for selected FIs
            FoodInstrument.UpdatePrintDates(GeneratedFoodInstrumentsList)


            Dim objprintconfirmation As New PrintConfirmation(StartingSerialNumber.Value, EndingSerialNumber.Value)
            objprintconfirmation.IsFICreationStatusUpdated = False
            objprintconfirmation.ShowPopup = True
            objprintconfirmation.IsCancelVisible = False
            ' Removing the handler before adding it ensures OnDisplayRegisterReport is attached
            ' exactly once to this popup's register event.
            RemoveHandler objprintconfirmation.Print_RegisterClick, AddressOf OnDisplayRegisterReport
            AddHandler objprintconfirmation.Print_RegisterClick, AddressOf OnDisplayRegisterReport
            ' Assigning the popup raises PopupPrintConfirmationVM, which is how the confirmation
            ' appears with Cancel hidden.
            PopupPrintConfirmationVM = objprintconfirmation
        Else
            ShowMessageBox(StringTable.Food.FoodInstrument.PromptMessages.SelectFItoPrint, "No Food Instrument Selected", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)

        End If

    End Sub

    ''' <summary>
    ''' Print Register
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnDisplayRegisterReport(ByVal e As Object)
        Try
            ' The event payload must be a ReportParameters; any other type makes CType throw, and
            ' the Catch below reports it.
            Dim reportParams As ReportParameters = CType(e, ReportParameters)
            m_ReportParameters = reportParams
            GenerateManualFIs = New ReportViewerControl(reportParams.ReportParameterList, String.Empty)
            GenerateManualFIs.OpenIEWindow()
        Catch ex As Exception
            ' Failures are shown as a status message holding the full exception text instead of
            ' being rethrown to the caller.
            PostStatusMessage(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Dont print anything in cancel button
    ''' </summary>
    ''' <param name="Value"></param>
    ''' <remarks></remarks>
    Private Sub Cancel(ByVal Value As Object)
        ' Publishes a navigation request for "GenerateManualFoodInstruments" without saving or
        ' printing anything.
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish("GenerateManualFoodInstruments")
    End Sub

    Private Sub OnOKButtonPressed()
        ' OnCancelGenerateManualFIs is passed as the callback, so the user's Yes or No answer is
        ' handled there.
        ShowMessageBox(StringTable.Food.FoodInstrument.PromptMessages.ConfirmMFIRegisterPrint, "Print Register Confirmation", MessageBoxButton.YesNo, MessageBoxImage.None, AddressOf OnCancelGenerateManualFIs, True)


    End Sub
    ''' <summary>
    ''' Yes navigates away like Cancel. No rebuilds the viewer from the saved m_ReportParameters
    ''' with ShowPopup turned off. Any other result leaves the page unchanged.
    ''' </summary>
    Private Sub OnCancelGenerateManualFIs(ByVal e As MessageBoxButtonPressedEventArgs)

        If e.Result = MessageBoxResult.Yes Then
            EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish("GenerateManualFoodInstruments")
        ElseIf e.Result = MessageBoxResult.No Then
            GenerateManualFIs = New ReportViewerControl(m_ReportParameters.ReportParameterList, String.Empty)
            GenerateManualFIs.ShowPopup = False

        End If

    End Sub

    Private Function GetManualFoodInstrumentToReprint(ByVal startingSerialNumber As Long, ByVal endingSerialNumber As Long) As ThreadSafeObservableCollection(Of ManualFoodInstrumenttoReprint)
        Dim ifs As IList(Of FoodInstrument) = New List(Of FoodInstrument)()
        Dim Manualfoodinstrumentsreprint As New ThreadSafeObservableCollection(Of ManualFoodInstrumenttoReprint)()
        ifs = GetSearchResults(startingSerialNumber, endingSerialNumber)
        For Each _fi As FoodInstrument In ifs
            ' Instruments with either a first or a last use date are dropped, so only never-used
            ' ones can be reprinted.
            If _fi.FirstUseDate.HasValue = False AndAlso _fi.LastUseDate.HasValue = False Then
                Dim _foodInstrumentToREprint As New ManualFoodInstrumenttoReprint()
                With _foodInstrumentToREprint
                    .FoodInstrumentToReprint = _fi
                    .IsSelectedFoodInstrument = False
                    If _fi.ManualTemplateID.HasValue = True Then
                        ' Single requires exactly one template with that ID in
                        ' m_ManualTemplatesList and throws on zero or several. Rows with no
                        ' ManualTemplateID leave FoodInstrumentType as Nothing.
                        .FoodInstrumentType = m_ManualTemplatesList.Where(Function(_M) _M.ID = _fi.ManualTemplateID.Value).Select(Function(_M) _M.Name).Single()
                    End If
                    ' Reads the name through the FICreationStatus navigation property, so each
                    ' instrument must have that status loaded.
                    .FICreationStatus = _fi.FICreationStatus.Name
                End With
                Manualfoodinstrumentsreprint.Add(_foodInstrumentToREprint)
            End If
        Next
        Return Manualfoodinstrumentsreprint

    End Function

    Private Function GetSearchResults(ByVal startingSerialNumber As Long, ByVal endingSerialNumber As Long) As IList(Of FoodInstrument)
        ' Always filters with a creation-status argument of 1 and passes Nothing as the last
        ' argument; only the range varies between calls.
        Return FoodIssuance.GetFoodInstrumentsBySerialNumberRangeandFICreationStatus(startingSerialNumber, endingSerialNumber, 1, Nothing)
    End Function


    ''' <summary>
    ''' The propertyName argument is not used; the check always concerns the pair of search bounds
    ''' and writes errors against SearchToSerialNumber.
    ''' </summary>
    Private Sub Validate(ByVal propertyName As String)
        If SearchFromSerialNumber.HasValue = True AndAlso SearchToSerialNumber.HasValue = False Then
            AddValidationError("SearchToSerialNumber", StringTable.Food.FoodInstrument.ValidationErrorMessages.EmptyEndingSerialNumber, MessageType.Erratum)
        Else

            ClearValidationErrors("SearchToSerialNumber")

        End If


        RaisePropertyChanged("SearchToSerialNumber")

        If IsValid = False Then
            ' The summary follows overall IsValid, so errors on other properties can also keep it
            ' visible.
            IsValidationErrorSummaryVisible = True
        Else
            IsValidationErrorSummaryVisible = False
        End If

    End Sub
    Public Sub New(ByVal startingSerialNumber As Long, endingSerialNumber As Long)
        Me.StartingSerialNumber = startingSerialNumber
        Me.EndingSerialNumber = endingSerialNumber


        ' The list starts as Nothing, so this assignment always runs; it guarantees a collection
        ' exists even if the later lookup throws.
        If ManualFoodInstrumentsToPrintList Is Nothing Then
            ManualFoodInstrumentsToPrintList = New ThreadSafeObservableCollection(Of ManualFoodInstrumenttoReprint)
        End If
        m_ManualTemplatesList = ManualTemplate.GetAllManualTemplateTypes()
        ' Loads the first result right away from the constructor's range, which must already be
        ' set because .Value is read on both bounds.
        ManualFoodInstrumentsToPrintList = GetManualFoodInstrumentToReprint(Me.StartingSerialNumber.Value, Me.EndingSerialNumber.Value)

    End Sub
    Public Overrides Sub CheckPreSaveValidation()
        ' All errors are cleared first, so Validate is skipped here only when the base class still
        ' reports SearchToSerialNumber as already checked.
        ClearAllValidationErrors()
        If HasBeenValidated("SearchToSerialNumber") = False Then
            Validate("SearchToSerialNumber")

        End If

    End Sub

End Class
''' <summary>
''' One row of the reprint grid. It pairs the underlying FoodInstrument with the user's tick and
''' display strings that GetManualFoodInstrumentToReprint fills in. Its properties raise no change
''' notices, so values set after binding are not pushed to the view.
''' </summary>
Public Class ManualFoodInstrumenttoReprint

    Dim m_FoodInstrumentToReprint As Tormevo.Model.FoodInstrument
    Dim m_IsSelectedFoodInstrument As Boolean
    Dim m_FoodInstrumentType As String
    Dim m_FICreationStatus As String

    Public Property FoodInstrumentToReprint() As Tormevo.Model.FoodInstrument
        Get
            Return m_FoodInstrumentToReprint
        End Get
        Set(ByVal value As Tormevo.Model.FoodInstrument)
            m_FoodInstrumentToReprint = value
        End Set
    End Property
    Public Property IsSelectedFoodInstrument() As Boolean
        Get
            Return m_IsSelectedFoodInstrument
        End Get
        Set(ByVal value As Boolean)
            ' Print reads this flag to decide which status and save list each instrument gets.
            m_IsSelectedFoodInstrument = value
        End Set
    End Property
    Public Property FoodInstrumentType() As String
        Get
            Return m_FoodInstrumentType
        End Get
        Set(ByVal value As String)
            m_FoodInstrumentType = value
        End Set
    End Property
    Public Property FICreationStatus() As String
        Get
            Return m_FICreationStatus
        End Get
        Set(ByVal value As String)
            m_FICreationStatus = value
        End Set
    End Property

End Class
