' Drives a screen where the user builds rows of manual food instrument requests, each row picking
' either a standard food package or a manual template plus a count, and then generates, saves and
' prints the instruments. Which of the two modes applies comes from SystemConfiguration;
' Initialize and PackageTypeChanged seed the row list for that mode, and AddPackage and
' RemovePackage edit it. Printing runs OnPrintingChunks as an asynchronous task: it validates the
' rows, totals counts per template ID, builds FoodInstrument objects, reserves a serial-number
' block, saves them consecutively, reads them back by range and status, prints them and shows a
' PrintConfirmation popup whose register click opens a report viewer. A separate public method
' copies instruments found by serial number into new, newly numbered ones.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model
Imports Tormevo.Framework
Imports Tormevo.ProxyService

Public Class GenerateManualFoodInstruments : Inherits ViewModelBase
#Region "Private Declarations"
    Private m_ManualFoodInstrumentsList As ObservableCollection(Of ManualFoodInstrument)
    Private m_IsStandardFoodPackageSelected As Boolean
    Private m_IsManualTemplateSelected As Boolean
    Private m_PrintConfirmation As Boolean
    Private m_PopupPrintConfirmationVM As PrintConfirmation
    Private m_StartingSerialNumber As Decimal
    Private m_EndingSerialNumber As Decimal
    Private m_StandardFoodPackages As List(Of ManualTemplate)
    Private m_ManualTemplates As List(Of ManualTemplate)
    Private m_StandardFoodPackageDictionary As Dictionary(Of ManualTemplate, Integer)
    Private m_ManualFoodTemplatesDictionary As Dictionary(Of ManualTemplate, Integer)
    ''' <summary>
    ''' Holds the row the user asked to remove while the confirmation box is open;
    ''' OnMessageBoxClosed reads it when the box closes.
    ''' </summary>
    Private m_FoodPackageTobeDeleted As Object
    ''' <summary>
    ''' Set only by OnDisplayRegisterReport; OnCancelGenerateManualFIs reuses it to rebuild the
    ''' report viewer on a No answer, so that branch depends on a register report having been opened
    ''' first.
    ''' </summary>
    Private m_ReportParameters As ReportParameters = Nothing
    Private m_GenerateManualFIs As ReportViewerControl
    Private m_FoodInstrumentsCount As Integer
#End Region

#Region "Constructor"
    Public Sub New()
        ' Initialize runs after error listening and the help link are set, and may already show a
        ' message box when the configuration selects neither mode.
        ListenforErrorChanges = True
        HelpLink = Help.Generate_Manual_Food_Instruments
        Initialize()
    End Sub
#End Region

    Public Property GenerateManualFIs As ReportViewerControl
        Get
            Return m_GenerateManualFIs
        End Get
        Set(ByVal value As ReportViewerControl)
            m_GenerateManualFIs = value
            RaisePropertyChanged("GenerateManualFIs")
        End Set
    End Property

    Public Overrides Property PageIsDirty() As Boolean
        Get
            ' if any foodinstruemnt is dirty return true
            If ManualFoodInstrumentsList.Any(Function(_MFI) _MFI.PageIsDirty = True) Then
                Return True
            Else
                Return MyBase.PageIsDirty
            End If
        End Get
        Set(ByVal value As Boolean)
            ' Clearing the flag cascades to every row so the getter above then reports clean;
            ' setting it to True touches only the base flag.
            MyBase.PageIsDirty = value
            If Not value Then
                For Each _MFI In ManualFoodInstrumentsList
                    _MFI.PageIsDirty = value
                Next
            End If
        End Set
    End Property

    Public Property FoodInstrumentsCount As Integer
        Get
            Return m_FoodInstrumentsCount
        End Get
        Set(ByVal value As Integer)
            m_FoodInstrumentsCount = value
            RaisePropertyChanged("FoodInstrumentsCount")
        End Set
    End Property

    Public Overrides ReadOnly Property ValidationErrors As IEnumerable(Of Tuple(Of String, MessageType))
        Get
            ' Starts from the page's own errors and appends each row's errors in list order, so
            ' page errors come first; the sequence is rebuilt on each read.
            Return ManualFoodInstrumentsList.Aggregate(MyBase.ValidationErrors, Function(_Current, _ManualFoodInstrument) _Current.Concat(_ManualFoodInstrument.ValidationErrors))
        End Get
    End Property

    Public Property StandardFoodPackages() As List(Of ManualTemplate)
        Get
            ' Loaded lazily from FoodIssuance and fetched again on any read that finds the cache
            ' null or empty, so an empty server result is retried on the next read.
            If m_StandardFoodPackages Is Nothing Then
                m_StandardFoodPackages = New List(Of ManualTemplate)
                m_StandardFoodPackages = FoodIssuance.GetStandardPackageTypes()
            Else
                If m_StandardFoodPackages.Count <= 0 Then
                    m_StandardFoodPackages = FoodIssuance.GetStandardPackageTypes()
                End If
            End If
            Return m_StandardFoodPackages
        End Get
        Set(ByVal value As List(Of ManualTemplate))
            m_StandardFoodPackages = value
        End Set
    End Property

    Public Property ManualTemplates() As List(Of ManualTemplate)
        Get
            ' Same lazy load as StandardFoodPackages: fetched again while the cache is null or
            ' empty.
            If m_ManualTemplates Is Nothing Then
                m_ManualTemplates = New List(Of ManualTemplate)
                m_ManualTemplates = FoodIssuance.GetManualTemplateTypes()
            Else
                If m_ManualTemplates.Count <= 0 Then
                    m_ManualTemplates = FoodIssuance.GetManualTemplateTypes()
                End If
            End If
            Return m_ManualTemplates
        End Get
        Set(ByVal value As List(Of ManualTemplate))
            m_ManualTemplates = value
        End Set
    End Property

    Public Property ManualFoodInstrumentsList As ObservableCollection(Of ManualFoodInstrument)
        Get
            ' The getter never returns Nothing: assigning Nothing, as PackageTypeChanged does,
            ' makes the next read create a fresh empty collection.
            If m_ManualFoodInstrumentsList Is Nothing Then
                m_ManualFoodInstrumentsList = New ObservableCollection(Of ManualFoodInstrument)
            End If
            Return m_ManualFoodInstrumentsList
        End Get
        Set(ByVal value As ObservableCollection(Of ManualFoodInstrument))
            m_ManualFoodInstrumentsList = value
            RaisePropertyChanged("ManualFoodInstrumentsList")
        End Set
    End Property

    Public Property IsStandardPackageSelected As Boolean
        Get
            Return m_IsStandardFoodPackageSelected
        End Get
        Set(ByVal value As Boolean)
            ' The setter ignores the assigned value and copies the flag from SystemConfiguration,
            ' so a mode change must be written to the configuration first, as PackageTypeChanged
            ' does.
            m_IsStandardFoodPackageSelected = SystemConfiguration.Current.IsStandardPackageSelected
        End Set
    End Property

    Public Property IsManualTemplateSelected As Boolean
        Get
            Return m_IsManualTemplateSelected
        End Get
        Set(ByVal value As Boolean)
            ' Like IsStandardPackageSelected, this mirrors SystemConfiguration rather than the
            ' assigned value.
            m_IsManualTemplateSelected = SystemConfiguration.Current.IsManualTemplateSelected
        End Set
    End Property

    Public Property PrintConfirmation As Boolean
        Get
            Return m_PrintConfirmation
        End Get
        Set(ByVal value As Boolean)
            m_PrintConfirmation = value
        End Set
    End Property

    Public Property PopupPrintConfirmationVM As PrintConfirmation
        Get
            Return m_PopupPrintConfirmationVM
        End Get
        Set(ByVal value As PrintConfirmation)
            m_PopupPrintConfirmationVM = value
            RaisePropertyChanged("PopupPrintConfirmationVM")
        End Set
    End Property

    Public Property StartingSerialNumber As Decimal
        Get
            Return m_StartingSerialNumber
        End Get
        Set(ByVal value As Decimal)
            m_StartingSerialNumber = value
        End Set
    End Property

    Public Property EndingSerialNumber As Decimal
        Get
            Return m_EndingSerialNumber
        End Get
        Set(ByVal value As Decimal)
            m_EndingSerialNumber = value
        End Set
    End Property

    Public ReadOnly Property IsPrintVisible As Boolean
        Get
            ' Computed from the row count with no notification of its own; AddPackage and
            ' OnMessageBoxClosed raise its change by hand after changing the rows.
            If ManualFoodInstrumentsList.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Property StandardFoodPackageDictionary As Dictionary(Of ManualTemplate, Integer)
        Get
            If m_StandardFoodPackageDictionary Is Nothing Then
                m_StandardFoodPackageDictionary = New Dictionary(Of ManualTemplate, Integer)
            End If
            Return m_StandardFoodPackageDictionary
        End Get
        Set(ByVal value As Dictionary(Of ManualTemplate, Integer))
            m_StandardFoodPackageDictionary = value
        End Set
    End Property

    Public Property ManualFoodTemplatesDictionary As Dictionary(Of ManualTemplate, Integer)
        Get
            If m_ManualFoodTemplatesDictionary Is Nothing Then
                m_ManualFoodTemplatesDictionary = New Dictionary(Of ManualTemplate, Integer)
            End If
            Return m_ManualFoodTemplatesDictionary
        End Get
        Set(ByVal value As Dictionary(Of ManualTemplate, Integer))
            m_ManualFoodTemplatesDictionary = value
        End Set
    End Property

    Public ReadOnly Property IsReadOnly As Boolean
        Get
            ' Verify Security based on Permissions
            Return SecurityManager.IsReadOnly(SecureFunctions.ManualFoodInstruments, False)
        End Get
    End Property

    Public ReadOnly Property IsPrintEnabled As Boolean
        Get
            ' Verify Security based on Permissions
            Return SecurityManager.HasAccess(SecureFunctions.ManualFoodInstrumenstPrint, True)
        End Get
    End Property

    Public Overrides Property PageIsReadOnly As Boolean
        Get
            ' Reports the page as editable whatever the permissions and discards writes;
            ' permission checks live in the command predicates below.
            Return False
        End Get
        Set(value As Boolean)
        End Set
    End Property

    Private Sub Initialize()
        IsStandardPackageSelected = SystemConfiguration.Current.IsStandardPackageSelected
        IsManualTemplateSelected = SystemConfiguration.Current.IsManualTemplateSelected
        ' Only one of the two configuration flags may be set; with neither set the busy flag is
        ' cleared and the user is told to check the setting, and no starting row is added below.
        ' With both set, the standard branch below is taken.
        If (IsStandardPackageSelected = True AndAlso IsManualTemplateSelected = False) OrElse (IsStandardPackageSelected = False AndAlso IsManualTemplateSelected = True) Then
            IsPageLoading = True
        Else
            IsPageLoading = False
            ShowMessageBoxForUnableToDetectManualFoodInstrumentProcessType()
        End If
        ClearAllValidationErrors()
        ' Seeds a single empty row for the active mode, with its lookup list fetched directly
        ' rather than through the cached properties, then marks the page clean so the starting row
        ' doesn't count as an edit.
        If IsStandardPackageSelected Then
            Dim _StandardFoodPackages As List(Of ManualTemplate) = FoodIssuance.GetStandardPackageTypes
            Dim _StandardFoodPackageVM As ManualFoodInstrument
            _StandardFoodPackageVM = New ManualFoodInstrument With {.StandardFoodPackages = _StandardFoodPackages, .StandardFoodPackageCount = 0}
            If Me.ManualFoodInstrumentsList Is Nothing Then
                ManualFoodInstrumentsList = New ObservableCollection(Of ManualFoodInstrument)
            End If
            ManualFoodInstrumentsList.Add(_StandardFoodPackageVM)
            IsPageLoading = False
            PageIsDirty = False
        ElseIf IsManualTemplateSelected Then
            Dim _ManualTemplates As List(Of ManualTemplate) = FoodIssuance.GetManualTemplateTypes
            Dim _ManualTemplateVM As ManualFoodInstrument
            _ManualTemplateVM = New ManualFoodInstrument With {.ManualTemplates = _ManualTemplates, .ManualTemplateCount = 0}
            If Me.ManualFoodInstrumentsList Is Nothing Then
                ManualFoodInstrumentsList = New ObservableCollection(Of ManualFoodInstrument)
            End If
            ManualFoodInstrumentsList.Add(_ManualTemplateVM)
            IsPageLoading = False
            PageIsDirty = False
        End If
    End Sub

    Private Sub ShowMessageBoxForUnableToDetectManualFoodInstrumentProcessType()
        Dim _ErrorMessage = StringTable.ManualFoodInstrument.ValidationErrorMessages.CheckManualFoodInstrumentSetting
        ShowMessageBox(_ErrorMessage, StringTable.ManualFoodInstrument.ValidationErrorMessages.CheckManualFoodInstrumentSettingTitle, MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
    End Sub

    Private Sub PackageTypeChanged(ByVal Value As Object)
        ' Value is the command parameter; only these two strings switch the mode, and any other
        ' value keeps the configuration but still discards the rows below.
        Dim _Value As String = Value.ToString()
        Select Case _Value
            Case "StandardFoodPackage"
                SystemConfiguration.Current.IsStandardPackageSelected = True
                SystemConfiguration.Current.IsManualTemplateSelected = False
            Case "ManualTemplate"
                SystemConfiguration.Current.IsManualTemplateSelected = True
                SystemConfiguration.Current.IsStandardPackageSelected = False
        End Select
        IsStandardPackageSelected = SystemConfiguration.Current.IsStandardPackageSelected
        IsManualTemplateSelected = SystemConfiguration.Current.IsManualTemplateSelected
        ' Drops all existing rows, edited or not, so the page restarts with one empty row of the
        ' new mode.
        ManualFoodInstrumentsList = Nothing
        AddPackage()
    End Sub

    Private Sub AddPackage()
        ' A new row gets the cached lookup list for the active mode and a zero count; if neither
        ' mode is set the row is added without lists.
        Dim _NewVM As ManualFoodInstrument = New ManualFoodInstrument
        If IsStandardPackageSelected Then
            With _NewVM
                .StandardFoodPackages = StandardFoodPackages
                .StandardFoodPackageCount = 0
                .IsStandardPackageSelected = True
            End With
        ElseIf IsManualTemplateSelected Then
            With _NewVM
                .ManualTemplates = ManualTemplates
                .ManualTemplateCount = 0
                .IsManualTemplateSelected = True
            End With
        End If
        If ManualFoodInstrumentsList Is Nothing Then
            ManualFoodInstrumentsList = New ObservableCollection(Of ManualFoodInstrument)
        End If
        ManualFoodInstrumentsList.Add(_NewVM)

        ' IsPrintVisible depends on the row count, so its change is raised here along with the
        ' list.
        RaisePropertyChanged("ManualFoodInstrumentsList")
        RaisePropertyChanged("IsPrintVisible")
    End Sub

    Private Sub AddPackage(ByVal Value As Object)
        ' Overload with the object parameter RelayCommand passes; the parameter is ignored.
        AddPackage()
    End Sub

    Private Function DetermineTotalTemplatesToBePrinted() As Dictionary(Of Integer, Integer)
        'Build selected packages and total number of items in that package
        Dim _PackagesCreated As Dictionary(Of Integer, Integer) = Nothing
        ' Rows without a selection or with a count of zero or less are skipped, then counts are
        ' summed per template ID. Example: rows (template 5, 2), (5, 3), (7, 0) give {5: 5}.
        ' Returns Nothing when there are no rows or neither mode is set, and an empty dictionary
        ' when no row qualifies; the caller treats both as empty.
        If ManualFoodInstrumentsList.Count <> 0 Then
            If IsManualTemplateSelected Then
                'Get Total Templates to be printed
                _PackagesCreated = ManualFoodInstrumentsList.Where(Function(_Item) _Item.SelectedManualFoodTemplate IsNot Nothing AndAlso _Item.ManualTemplateCount > 0).GroupBy(Function(_Item) _Item.SelectedManualFoodTemplate.ID, Function(ID, _Manual) New With {.ID = ID, .ManualTemplateGroup = _Manual}).Select(Function(_Grp) New With {.TemplateID = _Grp.ID, .Count = _Grp.ManualTemplateGroup.Sum(Function(_Item) _Item.ManualTemplateCount)}).ToDictionary(Function(_Template) _Template.TemplateID, Function(_Template) _Template.Count)
            ElseIf IsStandardPackageSelected Then
                ' Same grouping for standard packages, keyed by the selected package's ID.
                _PackagesCreated = ManualFoodInstrumentsList.Where(Function(_Item) _Item.SelectedStandardFoodPackage IsNot Nothing AndAlso _Item.StandardFoodPackageCount > 0).GroupBy(Function(_Item) _Item.SelectedStandardFoodPackage.ID, Function(ID, _Standard) New With {.ID = ID, .StandardTemplateGroup = _Standard}).Select(Function(_Grp) New With {.TemplateID = _Grp.ID, .Count = _Grp.StandardTemplateGroup.Sum(Function(_Item) _Item.StandardFoodPackageCount)}).ToDictionary(Function(_Template) _Template.TemplateID, Function(_Template) _Template.Count)
            End If
        End If

        Return _PackagesCreated
    End Function

    Private Sub SaveFoodInstruments(ByVal FoodInstruments As IEnumerable(Of FoodInstrument), ByVal StartingSerialNumber As Decimal)
        ' The server ID is 1 when online, otherwise the disconnected server's ID; it is passed to
        ' each Save.
        Dim _ServerID As Integer = If(DisconnectedParameters.Online, 1, DisconnectedParameters.DisconnectedServerID)
        ' Numbers run consecutively from the start. Example: start 100 with three instruments
        ' saves 100, 101, 102 and leaves EndingSerialNumber at 102; with no instruments it ends at
        ' 99.
        Dim _Sn As Decimal = StartingSerialNumber - 1
        For Each _Fi As FoodInstrument In FoodInstruments
            _Sn += 1
            _Fi.Save(_ServerID, _Sn)
        Next
        EndingSerialNumber = _Sn
    End Sub

    Private Sub OnPrintingChunks(ByVal Value As Object)
        ' Each row is revalidated from scratch; any error stops the run and shows the summary, and
        ' PageIsDirty is cleared only when validation passes.
        ClearAllValidationErrors()
        CheckPreSaveValidation()
        If ValidationErrors.Count > 0 Then
            IsValidationErrorSummaryVisible = True
            IsPageLoading = False
            Exit Sub
        Else
            PageIsDirty = False
            IsValidationErrorSummaryVisible = False
        End If

        Dim _TemplateIDTotalCountDictionary As Dictionary(Of Integer, Integer) = DetermineTotalTemplatesToBePrinted()
        ' Nothing or an empty dictionary means no row has both a selection and a positive count.
        If _TemplateIDTotalCountDictionary Is Nothing OrElse _TemplateIDTotalCountDictionary.Count = 0 Then
            ShowPackagEmptyMessage()
            IsPageLoading = False
            Exit Sub
        Else
            ' Standard packages expand through distribution rules; manual templates become one
            ' blank instrument per counted unit. An empty result means no template produced
            ' instruments, for example standard packages without a food classification or with no
            ' food of nonzero initial quantity.
            Dim _FoodInstruments As List(Of FoodInstrument) = CreateFoodInstruments(IsStandardPackageSelected, _TemplateIDTotalCountDictionary)
            If _FoodInstruments Is Nothing OrElse _FoodInstruments.Count = 0 Then
                ShowMessageBox(StringTable.Food.FoodInstrument.PromptMessages.VerifyManualTemplateSetup, "Verify Manual Template Setup", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
                IsPageLoading = False
                Exit Sub
            End If

            Dim _ServerID As Integer = If(DisconnectedParameters.Online, 1, DisconnectedParameters.DisconnectedServerID)

            Dim _StartingSerialNumber As Decimal
            ' Reserves a block of serial numbers sized to the instrument count and returns its
            ' first number; a failed call is tried once more, and an exception from that second
            ' call propagates out of this method.
            Try
                _StartingSerialNumber = FoodInstrumentConsignment.UpdateFoodInstrumentConsignment(_ServerID, _FoodInstruments.Count())
            Catch ex As Exception
                _StartingSerialNumber = FoodInstrumentConsignment.UpdateFoodInstrumentConsignment(_ServerID, _FoodInstruments.Count())
            End Try
            ' A zero start is treated as no reservation: nothing is saved or printed and only the
            ' busy flag is cleared.
            If _StartingSerialNumber <> 0 Then
                SaveFoodInstruments(_FoodInstruments, _StartingSerialNumber)
                ' Same arithmetic as SaveFoodInstruments: start 100 with three instruments gives
                ' 102.
                Dim _EndingSerialNumber As Decimal = (_StartingSerialNumber + _FoodInstruments.Count()) - 1
                ' The saved instruments are read back by that range and by the InventoryNotUpdated
                ' status they were created with, so printing works from the stored records rather
                ' than the in-memory list.
                Dim _FoodInstrumentsList As List(Of FoodInstrument) = GetGeneratedFoodInstruments(_StartingSerialNumber, _EndingSerialNumber)
                If _FoodInstrumentsList IsNot Nothing AndAlso _FoodInstrumentsList.Count <> 0 Then
                    Dim _CheckProcess As New CheckProcess()
                    _CheckProcess.PrintFoodInstrumentsAndCashValueVouchers(_FoodInstrumentsList, Nothing, Tormevo.Model.Clinic.Current)
                    'The following line updates the Print Date to today's date. It should update the FICreationStatus to Issued
                    FoodInstrument.UpdatePrintDates(_FoodInstrumentsList)
                    ' The popup shows the printed range; its register click routes to
                    ' OnDisplayRegisterReport, and removing the handler before adding keeps a
                    ' single subscription.
                    Dim _PrintConfirmationVM As New PrintConfirmation(CType(_StartingSerialNumber, Long), CType(_EndingSerialNumber, Long))
                    RemoveHandler _PrintConfirmationVM.Print_RegisterClick, AddressOf Me.OnDisplayRegisterReport
                    AddHandler _PrintConfirmationVM.Print_RegisterClick, AddressOf Me.OnDisplayRegisterReport
                    _PrintConfirmationVM.IsFICreationStatusUpdated = False
                    _PrintConfirmationVM.ShowPopup = True
                    _PrintConfirmationVM.IsCancelVisible = False
                    PopupPrintConfirmationVM = _PrintConfirmationVM
                End If
            End If
            IsPageLoading = False
        End If
    End Sub
    Private Function GetGeneratedFoodInstruments(ByVal StartingSerialNumber As Decimal, ByVal EndingSerialNumber As Decimal) As List(Of FoodInstrument)
        ' Only instruments still in the InventoryNotUpdated status are returned, so numbers in the
        ' range that carry another status are left out.
        Return FoodIssuance.GetFoodInstrumentsBySerialNumberRangeandFICreationStatus(StartingSerialNumber, EndingSerialNumber, ctFICreationStatusEnum.InventoryNotUpdated, Nothing)
    End Function

    Private Sub PrintManualInstruments(ByVal Value As Object)
        ' The busy indicator is set here before the task starts; OnPrintingChunks clears it on
        ' each of its return paths.
        IsPageLoading = True 'now show busy indicator
        StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)(New Action(Of Object)(AddressOf OnPrintingChunks), Value))
    End Sub

    Private Sub ShowPackagEmptyMessage()
        ShowMessageBox(StringTable.Food.FoodInstrument.PromptMessages.EmptyPackageInfo, "Empty Package Info", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
    End Sub

    Private Sub OnDisplayRegisterReport(ByVal e As Object)
        Try
            ' The event argument must be ReportParameters; a failed cast or viewer error is posted
            ' as a status message instead of being thrown.
            Dim ReportParameters As ReportParameters = CType(e, ReportParameters)
            m_ReportParameters = ReportParameters
            GenerateManualFIs = New ReportViewerControl(ReportParameters.ReportParameterList, String.Empty)
            GenerateManualFIs.OpenIEWindow()
        Catch ex As Exception
            PostStatusMessage(ex.ToString)
        End Try
    End Sub

    Private Sub OnOKButtonPressed()
        ' A Yes/No prompt whose answer is handled by OnCancelGenerateManualFIs.
        ShowMessageBox(StringTable.Food.FoodInstrument.PromptMessages.ConfirmMFIRegisterPrint, "Print Register Confirmation", MessageBoxButton.YesNo, MessageBoxImage.None, AddressOf OnCancelGenerateManualFIs, True)
    End Sub

    Private Sub OnCancelGenerateManualFIs(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
            ' Yes navigates to this same screen again by name; No rebuilds the register viewer
            ' from the stored parameters with its popup hidden. Any other result does nothing.
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish("GenerateManualFoodInstruments")
        ElseIf e.Result = MessageBoxResult.No Then
            GenerateManualFIs = New ReportViewerControl(m_ReportParameters.ReportParameterList, String.Empty)
            GenerateManualFIs.ShowPopup = False
        End If
    End Sub
#Region "Manual Food Instruments Creation"

    Private Function CreateFoodInstruments(ByVal IsStandardTemplate As Boolean, ByVal Templates As Dictionary(Of Integer, Integer)) As List(Of FoodInstrument)
        If IsStandardTemplate Then
            ' Chooses by the flag passed in; OnPrintingChunks passes IsStandardPackageSelected.
            Return CreateStandardPackageFoodInstruments(Templates)
        Else
            Return CreateManualFoodInstruments(Templates)
        End If
    End Function

    Private Function CreateManualFoodInstruments(ByVal Templates As Dictionary(Of Integer, Integer)) As List(Of FoodInstrument)
        'We will create foodinstruments equal to the total number of templates
        Dim _FoodInstruments As New List(Of FoodInstrument)()
        ' One instrument per counted unit, with no details. Example: {5: 2, 7: 1} gives three
        ' instruments, two for template 5 and one for template 7; a count of zero or less adds
        ' none for that key.
        For Each _Template As KeyValuePair(Of Integer, Integer) In Templates
            For _Index As Integer = 0 To _Template.Value - 1
                Dim _FoodInstrument As New FoodInstrument()
                With _FoodInstrument
                    .ctFICreationStatusID = ctFICreationStatusEnum.InventoryNotUpdated
                    .ManualTemplateID = _Template.Key
                    .ClinicID = Tormevo.Model.Clinic.Current.ID
                    .PrintDate = TormevoDate.Today
                End With
                _FoodInstruments.Add(_FoodInstrument)
            Next
        Next
        Return _FoodInstruments
    End Function


    Private Function ApplyDistributionRules(ByVal PreviewHelper As FoodInstrumentIssuancePreviewHelper, ByVal ManualTemplateID As Integer) As List(Of FoodInstrument)
        ' The helper is wrapped as the only entry of a preview's summary list and read back; each
        ' entry with a non-empty aggregation list becomes one instrument whose details copy the
        ' subcategory and quantity of each aggregated item.
        Dim FIsPreview As FoodInstrumentsPreview = New FoodInstrumentsPreview

        Dim FoodInstrumentPreviewList As List(Of FoodInstrumentIssuancePreviewHelper) = New List(Of FoodInstrumentIssuancePreviewHelper)
        FoodInstrumentPreviewList.Add(PreviewHelper)

        FIsPreview.FoodInstrumentIssuanceSummaryList = FoodInstrumentPreviewList
        Dim lstSelectedFoodInstruments As IList(Of FoodInstrumentIssuancePreviewHelper) = FIsPreview.FoodInstrumentIssuanceSummaryList
        Dim LstFIs As List(Of FoodInstrument) = New List(Of FoodInstrument)
        For Each _FoodInstrument In lstSelectedFoodInstruments.Where(Function(o) o.FoodIssuanceAggregationList.Count > 0)
            Dim _FQFoodInstrument As FoodInstrument = New FoodInstrument With {.ClinicID = Tormevo.Model.Clinic.Current.ID, .ctFICreationStatusID = ctFICreationStatusEnum.InventoryNotUpdated, .PrintDate = TormevoDate.Today, .ManualTemplateID = ManualTemplateID}

            For Each _FoodItem In _FoodInstrument.FoodIssuanceAggregationList
                _FQFoodInstrument.FoodInstrumentDetails.Add(New FoodInstrumentDetail With {.FoodSubcategoryID = _FoodItem.FoodSubCategory.ID, .Quantity = _FoodItem.Quantity})
            Next
            LstFIs.Add(_FQFoodInstrument)

        Next

        Return LstFIs
    End Function

    Private Function CreateStandardPackageFoodInstruments(ByVal Templates As Dictionary(Of Integer, Integer)) As List(Of FoodInstrument)
        Dim _FoodInstruments As New List(Of FoodInstrument)()
        For Each _Template As KeyValuePair(Of Integer, Integer) In Templates
            Dim _ManualID As Integer = _Template.Key
            Dim _TotalTemplates As Integer = _Template.Value
            'Get the ManualTemplate
            Dim _ManualTemplate = DataServicesFactory.GetFoodDataService.GetManualTemplate(_Template.Key)
            If _ManualTemplate.FoodClassificationID.HasValue Then
                Dim _ManualTemplateFoods As List(Of Food) = DataServicesFactory.GetFoodDataService.GetFoodByFoodClassification(_ManualTemplate.FoodClassificationID.Value)
                ' Foods with a zero initial quantity are dropped; if none remain, the template
                ' contributes nothing.
                _ManualTemplateFoods = _ManualTemplateFoods.FindAll(Function(_Food) _Food.InitialQuantity <> 0)
                If _ManualTemplateFoods IsNot Nothing AndAlso _ManualTemplateFoods.Count <> 0 Then
                    'Now apply Distribution rules but only for one instance
                    'Use the preview control that you built for each
                    Dim _FoodIssuanceList As List(Of FoodIssuanceAggregation) = _ManualTemplateFoods.Select(Function(_Food) New FoodIssuanceAggregation(_Food.GetFoodSubcategory, _Food.InitialQuantity)).ToList()
                    'Get a list of foodinstruments
                    Dim _FoodInstrumentPreviewer As New FoodInstrumentIssuancePreviewHelper()
                    ' Distribution rules run for one package only; the resulting instruments are
                    ' cloned below for the remaining packages.
                    _FoodInstrumentPreviewer.CreateFoodIssuanceAggregationList(_FoodIssuanceList)
                    'Create foodinstruments
                    Dim _CreatedFoodInstruments As List(Of FoodInstrument) = ApplyDistributionRules(_FoodInstrumentPreviewer, _ManualID)
                    _FoodInstruments.AddRange(_CreatedFoodInstruments)
                    ' Example: template 4 with a count of 3 whose rules yield 2 instruments gives
                    ' 2 from the rules plus 2 × 2 copies, 6 in all. Each copy gets new
                    ' FoodInstrumentDetail objects with the same subcategory and quantity instead
                    ' of sharing the originals.
                    If _TotalTemplates > 1 Then
                        For _Index As Integer = 0 To _TotalTemplates - 2
                            For Each _FoodInstrument In _CreatedFoodInstruments
                                Dim _StandardPackageFoodInstrument As FoodInstrument = New FoodInstrument With {.ctFICreationStatusID = ctFICreationStatusEnum.InventoryNotUpdated, .ManualTemplateID = _Template.Key, .ClinicID = Tormevo.Model.Clinic.Current.ID,
                                .PrintDate = TormevoDate.Today}
                                For Each _FoodInstrumentDetail In _FoodInstrument.FoodInstrumentDetails
                                    Dim _StandardPakageFoodDetail As New FoodInstrumentDetail With {.FoodSubcategoryID = _FoodInstrumentDetail.FoodSubcategoryID, .Quantity = _FoodInstrumentDetail.Quantity}
                                    _StandardPackageFoodInstrument.FoodInstrumentDetails.Add(_StandardPakageFoodDetail)
                                Next
                                _FoodInstruments.Add(_StandardPackageFoodInstrument)
                            Next
                        Next
                    End If
                End If
            End If
        Next
        Return _FoodInstruments
    End Function

#End Region

#Region "Commands Actions"
    Private Sub RemovePackage(ByVal Value As Object)
        ' The row waits in a field until the confirmation box returns.
        m_FoodPackageTobeDeleted = Value
        ShowMessageBox(StringTable.Food.FoodInstrument.PromptMessages.FoodPackageRemoveMessage, "Remove Food Package", MessageBoxButton.OkCancel, MessageBoxImage.Question, AddressOf OnMessageBoxClosed, False)
    End Sub

    Private Sub OnMessageBoxClosed(ByVal e As MessageBoxButtonPressedEventArgs)
        ' Only Ok removes the row; any other result leaves the list unchanged.
        Select Case e.Result
            Case MessageBoxResult.No
            Case MessageBoxResult.Ok
                If m_FoodPackageTobeDeleted IsNot Nothing Then
                    Dim packageToRemove As ManualFoodInstrument = CType(m_FoodPackageTobeDeleted, ManualFoodInstrument)
                    ManualFoodInstrumentsList.Remove(packageToRemove)
                    ' After removal the page is marked clean, which also clears each remaining
                    ' row's dirty flag, and the remaining rows are revalidated so the summary
                    ' reflects only them.
                    PageIsDirty = False
                    ClearAllValidationErrors()
                    CheckPreSaveValidation()
                    If Not IsValid Then
                        IsValidationErrorSummaryVisible = True
                    Else
                        IsValidationErrorSummaryVisible = False
                    End If
                    RaisePropertyChanged("IsPrintVisible")
                End If
        End Select
    End Sub

    Private Sub Cancel(ByVal value As Object)
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

#End Region

#Region "Methods"
    Public Overrides Sub CheckPreSaveValidation()
        ' Each row is cleared and then revalidated; the page's ValidationErrors collects these row
        ' errors after the base errors.
        For Each _MFI In ManualFoodInstrumentsList
            _MFI.ClearAllValidationErrors()
            _MFI.CheckPreSaveValidation()
        Next
    End Sub

    Public Function CreateFoodInstrumentsForConsignments(ByVal SerialNumbers As List(Of Decimal)) As List(Of FoodInstrument)
        Dim _foodInstrumentList As New List(Of FoodInstrument)()
        Dim _fiToCopy As FoodInstrument = Nothing
        Dim _ServerID As Integer = If(DisconnectedParameters.Online, 1, DisconnectedParameters.DisconnectedServerID)

        ' Each instrument fetched by serial number is turned into a new record in place: serial
        ' number reset to 0, status set to InventoryNotUpdated, its ID and each detail ID set to
        ' Nothing, then saved with no serial number. The returned objects are the fetched ones
        ' after that save.
        For Each _SerialNumber As Decimal In SerialNumbers
            _fiToCopy = FoodInstrument.GetFoodInstrumentBySerialNumber(_SerialNumber)
            With _fiToCopy
                .SerialNumber = 0
                .ctFICreationStatusID = ctFICreationStatusEnum.InventoryNotUpdated
                .ID = Nothing
                For Each _fd In .FoodInstrumentDetails
                    _fd.ID = Nothing
                Next
                .Save(_ServerID, Nothing)
            End With
            _foodInstrumentList.Add(_fiToCopy)
        Next

        Return _foodInstrumentList
    End Function
#End Region

#Region "Relay Commands"
    ''' <summary>
    ''' Each read of these command properties builds a new RelayCommand; the second argument, where
    ''' given, is a can-execute check based on SecurityManager permissions.
    ''' </summary>
    Public ReadOnly Property PackageTypeChangedCommand As ICommand
        Get
            Return New RelayCommand(AddressOf PackageTypeChanged)
        End Get
    End Property

    Public ReadOnly Property AddPackageCommand As ICommand
        Get
            Return New RelayCommand(AddressOf AddPackage, Function() SecurityManager.HasAccess(SecureFunctions.ManualFoodInstruments, True))
        End Get
    End Property

    Public ReadOnly Property PrintCommand As ICommand
        Get
            Return New RelayCommand(AddressOf PrintManualInstruments, Function() SecurityManager.HasAccess(SecureFunctions.ManualFoodInstruments, True))
        End Get
    End Property

    Public ReadOnly Property RemovePackageCommand As ICommand
        Get
            ' Removing rows needs update access, while adding and printing use the HasAccess check
            ' on the same function.
            Return New RelayCommand(AddressOf RemovePackage, Function() SecurityManager.HasUpdateAccess(SecureFunctions.ManualFoodInstruments, True))
        End Get
    End Property

    Public ReadOnly Property CancelGenerationCommand As ICommand
        Get
            Return New RelayCommand(AddressOf Cancel)
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Generates a new manual food instrument in place of each of these (reprinted) serial numbers:
    ''' a copy of the instrument of that number, with its details, numbered from a newly reserved
    ''' block and saved as created. The originals are the ones the reprint screen marked for
    ''' generation (the creation status at position 3 of the configuration). Returns the new ones.
    ''' </summary>
    Public Function GenerateManualFoodInstruments(ByVal SerialNumbers As List(Of Decimal)) As List(Of FoodInstrument)
        ' Serial numbers are looked up one at a time with equal range bounds; a null list counts
        ' as empty, and a number listed twice collects its instrument twice.
        Dim _Originals As New List(Of FoodInstrument)
        For Each _SerialNumber As Decimal In If(SerialNumbers, New List(Of Decimal))
            Dim _Found As List(Of FoodInstrument) = FoodIssuance.GetFoodInstrumentsBySerialNumberRangeandFICreationStatus(_SerialNumber, _SerialNumber, ConfigurationVM.FICreationStatuses(3).ID, Nothing)
            If _Found IsNot Nothing Then _Originals.AddRange(_Found)
        Next

        Dim _NewFoodInstruments As New List(Of FoodInstrument)
        For Each _Original As FoodInstrument In _Originals
            Dim _NewFI As New FoodInstrument With {.FamilyID = _Original.FamilyID,
                                                   .FirstUseDate = _Original.FirstUseDate,
                                                   .LastUseDate = _Original.LastUseDate,
                                                   .IssuedDate = _Original.IssuedDate,
                                                   .ClinicID = _Original.ClinicID,
                                                   .ManualTemplateID = _Original.ManualTemplateID,
                                                   .PrintName = _Original.PrintName,
                                                   .FirstName = _Original.FirstName,
                                                   .LastName = _Original.LastName,
                                                   .ctFICreationStatusID = Model.Lookup.FICreationStatusEnum.Created,
                                                   .PrintDate = TormevoDate.Today}
            ' Details come from the loaded instrument when it has any, otherwise they are fetched
            ' by the original's ID; each is copied into a new detail object through CopyTo.
            Dim _Details As List(Of FoodInstrumentDetail) = If(_Original.FoodInstrumentDetails IsNot Nothing AndAlso _Original.FoodInstrumentDetails.Count > 0,
                                                               _Original.FoodInstrumentDetails,
                                                               FoodInstrumentDetail.GetFoodInstrumentDetailsByFoodInstrument(_Original.ID))
            For Each _Detail As FoodInstrumentDetail In If(_Details, New List(Of FoodInstrumentDetail))
                Dim _NewDetail As New FoodInstrumentDetail
                _Detail.CopyTo(_NewDetail)
                _NewFI.FoodInstrumentDetails.Add(_NewDetail)
            Next
            _NewFoodInstruments.Add(_NewFI)
        Next

        ' With no matches, no serial numbers are reserved and an empty list is returned.
        If _NewFoodInstruments.Count = 0 Then Return _NewFoodInstruments
        Dim _ServerID As Integer = If(DisconnectedParameters.Online, 1, DisconnectedParameters.DisconnectedServerID)
        ' Reserves one number per new instrument; SaveFoodInstruments numbers them from the
        ' returned start and leaves EndingSerialNumber on the last.
        Dim _StartingSerialNumber As Decimal = FoodInstrumentConsignment.UpdateFoodInstrumentConsignment(_ServerID, _NewFoodInstruments.Count)
        SaveFoodInstruments(_NewFoodInstruments, _StartingSerialNumber)
        Return _NewFoodInstruments
    End Function

End Class
