' Shows the existing vendors that match a vendor being entered, and lets the user continue, open
' one of them, or cancel. The constructor copies the matching model vendors and turns each one
' into a Vendor view model in Vendors. Each view model gets its operations, hours and assessment
' questions from the model. Each command hides the popup and raises its own parameterless event;
' Continue and Open also record the choice in SearchResultsStatus first. Open also loads the
' selected vendor, publishes it as the current vendor and requests navigation, so listeners read
' SearchResultsStatus after an event fires to learn the outcome.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Input
Imports Tormevo.Utility.Enums
''' <summary>
''' View model for the matching-vendors popup; all of its list state is built once in the
''' constructor and then read by the view through the properties below.
''' </summary>
Public Class ExistingVendor
    Inherits ViewModelBase
#Region "Class Variables"

    Private m_ShowPopup As Boolean
    ''' <summary>
    ''' Bound list shown to the user, filled by InitializeProperties in the same order as the
    ''' matching vendors, with one entry per input item, duplicates included.
    ''' </summary>
    Private m_Vendors As ObservableCollection(Of Vendor) = New ObservableCollection(Of Vendor)
    Private m_SelectedVendor As Vendor
    Private m_Vendor As Model.Vendor
    Private m_IsNew As Boolean
    Private m_IsEnabled As Boolean = True
    Private m_FullAddress As String
    Private m_VendorModel As Model.Vendor
    Private m_PhysicalAddress As AddressControlVM
    ''' <summary>
    ''' Outcome of the popup; it keeps the enum's default until Continue or Open sets it, and Cancel
    ''' leaves it unchanged.
    ''' </summary>
    Private m_SearchResultsStatus As DuplicateVendorSearchResultStatus
    ''' <summary>
    ''' Passed to the constructor of every Vendor view model built here, so all entries share this
    ''' one pre-screen object.
    ''' </summary>
    Private m_VendorPreScreenByRef As VendorPreScreen
    ''' <summary>
    ''' Private copy of the caller's matches, read only by InitializeProperties.
    ''' </summary>
    Private m_MatchingVendors As List(Of Model.Vendor) = New List(Of Model.Vendor)

#End Region

#Region "Constructors"
    ''' <summary>
    ''' MatchingVendors must not be Nothing, because AddRange on Nothing throws. ByRef has no effect
    ''' after the call since the parameter is never reassigned; the field simply holds the same
    ''' object the caller passed.
    ''' </summary>
    Public Sub New(ByVal MatchingVendors As List(Of Model.Vendor), ByRef _VendorPreScreenByRef As VendorPreScreen)
        m_VendorPreScreenByRef = _VendorPreScreenByRef

        'Do not hold a reference to the list outside of the constructor. Copy the items into a list we own.
        m_MatchingVendors.AddRange(MatchingVendors)

        ' Must run after the list copy and the pre-screen field are set, since it reads both.
        InitializeProperties()
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Written through the field by OnContinue and OnOpen and raises no change notification, so
    ''' callers read it after the matching event fires.
    ''' </summary>
    Public Property SearchResultsStatus As DuplicateVendorSearchResultStatus
        Get
            Return m_SearchResultsStatus
        End Get
        Set(value As DuplicateVendorSearchResultStatus)
            m_SearchResultsStatus = value
        End Set
    End Property


    Public ReadOnly Property IsNew As Boolean
        Get
            Return m_IsNew
        End Get
    End Property
    ''' <summary>
    ''' Like ShowPopup below, setting this raises no change notification, so a bound view does not
    ''' pick up a new value by itself.
    ''' </summary>
    Public Property IsEnabled As Boolean
        Get
            Return m_IsEnabled
        End Get
        Set(value As Boolean)
            m_IsEnabled = value
        End Set
    End Property
    ''' <summary>
    ''' Cleared by every command handler before its event is raised; nothing here sets it to True.
    ''' </summary>
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
        End Set
    End Property
    ''' <summary>
    ''' Replacing the collection raises a change for Vendors; InitializeProperties adds to the
    ''' existing instance instead and relies on the collection's own add notifications.
    ''' </summary>
    Public Property Vendors As ObservableCollection(Of Vendor)
        Get
            Return m_Vendors
        End Get
        Set(value As ObservableCollection(Of Vendor))
            m_Vendors = value
            RaisePropertyChanged("Vendors")
        End Set
    End Property
    ''' <summary>
    ''' Set by the view's selection; OnOpen uses only its ID and reloads the vendor from the model.
    ''' </summary>
    Public Property SelectedVendor As Vendor
        Get
            Return m_SelectedVendor
        End Get
        Set(value As Vendor)
            m_SelectedVendor = value
            RaisePropertyChanged("SelectedVendor")
        End Set
    End Property
    Public Property Vendor As Model.Vendor
        Get
            Return m_Vendor
        End Get
        Set(value As Model.Vendor)
            m_Vendor = value
            RaisePropertyChanged("Vendor")
        End Set
    End Property
    Public Property VendorModel As Model.Vendor
        Get
            Return m_VendorModel
        End Get

        Set(Value As Model.Vendor)
            m_VendorModel = Value

        End Set
    End Property
    ''' <summary>
    ''' Computed on every read from PhysicalAddress, which must be set first. It is empty when the
    ''' first street line is empty; otherwise the parts are joined with fixed separators, so lines
    ''' "A" and "B", city "C", state "ST" and zip "Z" give "A  B, C,  ST,  Z". An empty second line
    ''' still keeps its separator: "A  , C,  ST,  Z".
    ''' </summary>
    Public ReadOnly Property FullAddress As String
        Get
            If String.IsNullOrEmpty(PhysicalAddress.StreetAddress1) Then
                Return String.Empty
            End If
            Return PhysicalAddress.StreetAddress1 + "  " + PhysicalAddress.StreetAddress2 + ", " + PhysicalAddress.City + ",  " + PhysicalAddress.State.Abbreviation + ",  " + PhysicalAddress.ZipCode
        End Get
    End Property
    ''' <summary>
    ''' Also raises a change for FullAddress, because that text is derived from this object and a
    ''' binding would otherwise keep showing the old value.
    ''' </summary>
    Public Property PhysicalAddress As AddressControlVM
        Get
            Return m_PhysicalAddress
        End Get
        Set(Value As AddressControlVM)
            m_PhysicalAddress = Value
            RaisePropertyChanged("PhysicalAddress")
            RaisePropertyChanged("FullAddress")
        End Set
    End Property

#End Region

#Region "Commands"

    ''' <summary>
    ''' Each read returns a new RelayCommand wrapping the handler; none of the handlers uses the
    ''' command parameter passed by the view.
    ''' </summary>
    Public ReadOnly Property ContinueCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnContinue)
        End Get
    End Property
    Public ReadOnly Property OpenCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnOpen)
        End Get
    End Property
    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf onCancel)
        End Get
    End Property
#End Region

#Region "Events"
    ''' <summary>
    ''' The three events carry no arguments; subscribers learn the result from SearchResultsStatus
    ''' and SelectedVendor on this object.
    ''' </summary>
    Public Delegate Sub ContinueButtonPressedEventHandler()
    Public Event ContinueButtonPressed As ContinueButtonPressedEventHandler

    Public Delegate Sub OpenButtonPressedEventHandler()
    Public Event OpenButtonPressed As OpenButtonPressedEventHandler

    Public Delegate Sub CancelButtonPressedEventHandler()
    Public Event CancelButtonPressed As CancelButtonPressedEventHandler
#End Region

#Region "Methods"
    ''' <summary>
    ''' Builds one Vendor view model per matching vendor and appends it to Vendors; an empty list
    ''' leaves Vendors empty. Identity, tax, permit, address, agency and authorization fields are
    ''' copied one to one. Operations, hours and questions are filled only when the vendor has a
    ''' current operation.
    ''' </summary>
    Private Sub InitializeProperties()

        HelpLink = Help.Existing_Vendors

        For Each _vendorModel In m_MatchingVendors
            Dim _VendorVM As New Vendor(m_VendorPreScreenByRef)
            _VendorVM.ID = _vendorModel.ID
            _VendorVM.Name = _vendorModel.Name
            _VendorVM.FederalTaxID = _vendorModel.FederalTaxId
            _VendorVM.StateTaxID = _vendorModel.StateTaxId
            _VendorVM.FoodPermitNumber = _vendorModel.FoodPermitNumber
            _VendorVM.SNAPID = _vendorModel.VendorSNAPId
            ' Each address view model is built from its own address, with its own type and False,
            ' as in the lines below.
            _VendorVM.PhysicalAddressVM = New AddressControlVM(_vendorModel.CurrentPhysicalAddress, AddressType.Physical, False)
            _VendorVM.MailingAddress = New AddressControlVM(_vendorModel.MailingAddress, AddressType.Mailing, False)
            _VendorVM.SelectedLocalAgency = _vendorModel.LocalAgency
            _VendorVM.VendorAuthorization = _vendorModel.CurrentVendorAuthorization
            ' GetVendorWIC is called twice for a vendor that has a WIC record, once for the check
            ' and once for the value; a vendor without one gets an empty string.
            _VendorVM.VendorWICID = If(Model.Vendor.GetVendorWIC(_vendorModel.ID) Is Nothing, "", Model.Vendor.GetVendorWIC(_vendorModel.ID).VendorWICId)

            Dim vendorOp As Model.VendorOperation = _vendorModel.CurrentVendorOperation

            ' Always assigned, so a vendor without a current operation still has a non-null
            ' VendorOperations object holding its starting values.
            _VendorVM.VendorOperations = New VendorOperations

            ' Everything from here down to the questions depends on the current operation; without
            ' one, the vendor keeps only the fields set above.
            If vendorOp IsNot Nothing Then
                'datamapper
                _VendorVM.VendorOperations.ID = vendorOp.ID
                _VendorVM.VendorOperations.NumberOfRegisters = vendorOp.NumberOfRegisters
                _VendorVM.VendorOperations.SquareFootage = vendorOp.SquareFootage
                ' A missing shopping radius becomes 0.
                _VendorVM.VendorOperations.NormalShoppingRadius = If(vendorOp.ShoppingRadius Is Nothing, 0, vendorOp.ShoppingRadius)
                _VendorVM.VendorOperations.SNAPSalesActual = vendorOp.ActualSNAPSales
                _VendorVM.VendorOperations.SNAPSalesProjected = vendorOp.ProjectedSNAPSales
                _VendorVM.VendorOperations.FoodSalesActual = vendorOp.ActualTotalSales
                _VendorVM.VendorOperations.FoodSalesProjected = vendorOp.ProjectedTotalSales
                _VendorVM.VendorOperations.OtherFormulaSource = vendorOp.SecondaryFormulaSupplier

                ' Both nullable flags are copied only when present; when absent, VendorOperations
                ' keeps whatever value it starts with.
                If vendorOp.IsCompliantWithUnemployment.HasValue Then
                    _VendorVM.VendorOperations.UnemploymentCompliant = vendorOp.IsCompliantWithUnemployment
                End If

                If vendorOp.WICSalesMoreThan50Percent.HasValue Then
                    _VendorVM.VendorOperations.WICSalesMoreThan50Percent = vendorOp.WICSalesMoreThan50Percent
                End If


                _VendorVM.VendorOperations.IsAuthorizedByOtherStates = vendorOp.IsAuthorizedByOtherStates
                _VendorVM.VendorOperations.HasScanner = vendorOp.HasScanningCapability
                _VendorVM.VendorOperations.EWICCapable = vendorOp.HasWICScanningCapability

                'datamapper
                _VendorVM.SelectedFormulaSupplierID = vendorOp.FormulaSupplierID
                _VendorVM.SelectedGrocerySupplierID = vendorOp.GrocerySupplierID

                ' Hours are looked up by the operation's ID; any day with no record keeps its
                ' starting hours view model untouched.
                Dim _HOO = _vendorModel.GetHoursOfOperation(vendorOp.ID)
                'datamapper
                For Each HOO In _HOO

                    ' Every day is handled the same way, so a second record for the same day
                    ' overwrites the first.
                    Select Case HOO.DayOfWeek
                        Case DayOfWeek.Sunday
                            _VendorVM.SundayHoursOfOperation.ID = HOO.ID
                            _VendorVM.SundayHoursOfOperation.Closed = HOO.Closed
                            _VendorVM.SundayHoursOfOperation.TwentyFourHours = HOO.TwentyFourHour
                            _VendorVM.SundayHoursOfOperation.StartTimeHour = HOO.StartTime
                            _VendorVM.SundayHoursOfOperation.EndTimeHour = HOO.EndTime
                            ' Closed or open 24 hours disables the time fields; otherwise
                            ' HoursEnabled is left as it was rather than set to True. Or evaluates
                            ' both sides every time.
                            If _VendorVM.SundayHoursOfOperation.Closed = True _
                            Or _VendorVM.SundayHoursOfOperation.TwentyFourHours = True Then
                                _VendorVM.SundayHoursOfOperation.HoursEnabled = False
                            End If

                        Case DayOfWeek.Monday
                            _VendorVM.MondayHoursOfOperation.ID = HOO.ID
                            _VendorVM.MondayHoursOfOperation.Closed = HOO.Closed
                            _VendorVM.MondayHoursOfOperation.TwentyFourHours = HOO.TwentyFourHour
                            _VendorVM.MondayHoursOfOperation.StartTimeHour = HOO.StartTime
                            _VendorVM.MondayHoursOfOperation.EndTimeHour = HOO.EndTime
                            If _VendorVM.MondayHoursOfOperation.Closed = True _
                            Or _VendorVM.MondayHoursOfOperation.TwentyFourHours = True Then
                                _VendorVM.MondayHoursOfOperation.HoursEnabled = False
                            End If

                        Case DayOfWeek.Tuesday
                            _VendorVM.TuesdayHoursOfOperation.ID = HOO.ID
                            _VendorVM.TuesdayHoursOfOperation.Closed = HOO.Closed
                            _VendorVM.TuesdayHoursOfOperation.TwentyFourHours = HOO.TwentyFourHour
                            _VendorVM.TuesdayHoursOfOperation.StartTimeHour = HOO.StartTime
                            _VendorVM.TuesdayHoursOfOperation.EndTimeHour = HOO.EndTime
                            If _VendorVM.TuesdayHoursOfOperation.Closed = True _
                            Or _VendorVM.TuesdayHoursOfOperation.TwentyFourHours = True Then
                                _VendorVM.TuesdayHoursOfOperation.HoursEnabled = False
                            End If

                        Case DayOfWeek.Wednesday
                            _VendorVM.WednesdayHoursOfOperation.ID = HOO.ID
                            _VendorVM.WednesdayHoursOfOperation.Closed = HOO.Closed
                            _VendorVM.WednesdayHoursOfOperation.TwentyFourHours = HOO.TwentyFourHour
                            _VendorVM.WednesdayHoursOfOperation.StartTimeHour = HOO.StartTime
                            _VendorVM.WednesdayHoursOfOperation.EndTimeHour = HOO.EndTime
                            If _VendorVM.WednesdayHoursOfOperation.Closed = True _
                            Or _VendorVM.WednesdayHoursOfOperation.TwentyFourHours = True Then
                                _VendorVM.WednesdayHoursOfOperation.HoursEnabled = False
                            End If

                        Case DayOfWeek.Thursday
                            _VendorVM.ThursdayHoursOfOperation.ID = HOO.ID
                            _VendorVM.ThursdayHoursOfOperation.Closed = HOO.Closed
                            _VendorVM.ThursdayHoursOfOperation.TwentyFourHours = HOO.TwentyFourHour
                            _VendorVM.ThursdayHoursOfOperation.StartTimeHour = HOO.StartTime
                            _VendorVM.ThursdayHoursOfOperation.EndTimeHour = HOO.EndTime
                            If _VendorVM.ThursdayHoursOfOperation.Closed = True _
                            Or _VendorVM.ThursdayHoursOfOperation.TwentyFourHours = True Then
                                _VendorVM.ThursdayHoursOfOperation.HoursEnabled = False
                            End If

                        Case DayOfWeek.Friday
                            _VendorVM.FridayHoursOfOperation.ID = HOO.ID
                            _VendorVM.FridayHoursOfOperation.Closed = HOO.Closed
                            _VendorVM.FridayHoursOfOperation.TwentyFourHours = HOO.TwentyFourHour
                            _VendorVM.FridayHoursOfOperation.StartTimeHour = HOO.StartTime
                            _VendorVM.FridayHoursOfOperation.EndTimeHour = HOO.EndTime
                            If _VendorVM.FridayHoursOfOperation.Closed = True _
                            Or _VendorVM.FridayHoursOfOperation.TwentyFourHours = True Then
                                _VendorVM.FridayHoursOfOperation.HoursEnabled = False
                            End If

                        Case DayOfWeek.Saturday
                            _VendorVM.SaturdayHoursOfOperation.ID = HOO.ID
                            _VendorVM.SaturdayHoursOfOperation.Closed = HOO.Closed
                            _VendorVM.SaturdayHoursOfOperation.TwentyFourHours = HOO.TwentyFourHour
                            _VendorVM.SaturdayHoursOfOperation.StartTimeHour = HOO.StartTime
                            _VendorVM.SaturdayHoursOfOperation.EndTimeHour = HOO.EndTime
                            If _VendorVM.SaturdayHoursOfOperation.Closed = True _
                            Or _VendorVM.SaturdayHoursOfOperation.TwentyFourHours = True Then
                                _VendorVM.SaturdayHoursOfOperation.HoursEnabled = False
                            End If

                    End Select

                Next

                Dim assessmentQuestions As List(Of Model.AssessmentQuestion)
                assessmentQuestions = Nothing
                ' The question set is fetched again for each vendor that has an operation, inside
                ' the loop.
                assessmentQuestions = Model.VendorAuthorization.GetVendorAssessmentQuestions


                ' With no questions, QuestionList is not assigned at all.
                If assessmentQuestions IsNot Nothing AndAlso assessmentQuestions.Count <> 0 Then
                    ' Reads the current authorization, so a vendor with questions to show must
                    ' have one.
                    Dim lstAnswers As List(Of Model.AssessmentAnswer) = _vendorModel.CurrentVendorAuthorization.AssessmentAnswers

                    ' Saved answers are passed along with the questions when there are any;
                    ' otherwise only the questions are passed.
                    If lstAnswers IsNot Nothing AndAlso lstAnswers.Count <> 0 Then
                        _VendorVM.QuestionList = New QuestionFlowDocumentReader(assessmentQuestions, lstAnswers)
                    Else
                        _VendorVM.QuestionList = New QuestionFlowDocumentReader(assessmentQuestions)
                    End If
                End If

            End If


            ' Added whether or not an operation exists, so every matching vendor appears in the
            ' list.
            Vendors.Add(_VendorVM)
        Next


    End Sub
    ''' <summary>
    ''' Hides the popup and raises CancelButtonPressed without touching SearchResultsStatus.
    ''' </summary>
    Private Sub onCancel(Navigate As Object)
        ShowPopup = False
        RaiseEvent CancelButtonPressed()
    End Sub
    Private Sub OnContinue(Navigate As Object)
        ShowPopup = False
        ' Written to the field the property returns, before the event is raised, so subscribers
        ' read Continue.
        m_SearchResultsStatus = DuplicateVendorSearchResultStatus.Continue
        RaiseEvent ContinueButtonPressed()

    End Sub
    ''' <summary>
    ''' Loads the selected vendor again by ID and publishes it as the current vendor. It then
    ''' requests navigation to the authorization view when approval is in progress, or to the vendor
    ''' folder otherwise.
    ''' </summary>
    Private Sub OnOpen(Navigate As Object)

        Dim VendorOpen As Model.Vendor
        ' With no selection nothing is loaded or published, but the popup still closes and
        ' OpenSelected is still recorded and raised below.
        If Not SelectedVendor Is Nothing Then
            VendorOpen = New Model.Vendor
            VendorOpen = Model.Vendor.GetVendor(SelectedVendor.ID)
            ' The current-vendor event is published before the navigation event, in that order.
            EventAggregatorservice.EventService.GetEvent(Of Events.Vendor.CurrentVendorChangedEvent).Publish(VendorOpen)
            ' Requires the loaded vendor to have a current authorization with a status.
            If VendorOpen.CurrentVendorAuthorization.VendorAuthorizationStatus.ID = Utility.Enums.VendorAuthorizationStatusType.ApprovalInProgress Then
                Dim Auth As New VendorAuthorization
                EventAggregatorservice.EventService.GetEvent(Of Events.VendorServicesNavigateEvent).Publish("VendorAuthorization")
            Else
                Dim _VendorFolder As New VendorFolder
                EventAggregatorservice.EventService.GetEvent(Of Events.VendorServicesNavigateEvent).Publish("VendorFolder")
            End If

        End If

        ShowPopup = False
        ' Set before OpenButtonPressed fires, so listeners read OpenSelected.
        m_SearchResultsStatus = DuplicateVendorSearchResultStatus.OpenSelected
        RaiseEvent OpenButtonPressed()

    End Sub

#End Region

End Class
