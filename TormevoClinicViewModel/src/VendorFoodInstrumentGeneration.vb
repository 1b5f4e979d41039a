' Drives a screen that generates compliance-buy or educational-buy food instruments for a mock
' participant at a vendor. The same screen lets the user add or edit that mock participant and
' issue it an identity card or an EBT card. The user picks a participant and a first and last date
' to spend, then builds package rows (VendorManualFoodInstrument children), each holding food
' lines seeded from a standard package and extended through the add-item fields. Printing
' validates the page and its rows, then either saves educational buys or asks the model layer for
' a serial-number range of compliance-buy instruments. Depending on the participant's clinic it
' then prints checks or issues EBT benefits. Card and EBT calls go through the food data service,
' and a failure opens a response popup that can reopen the popup it replaced.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Common.WebServices
Imports Tormevo.Framework.Events
Imports Tormevo.Logging
Imports Tormevo.Model
Imports Tormevo.ProxyService

''' <summary>
''' Most state lives in private fields mirrored by properties that raise change notifications by
''' name. The package rows in VendorManualFoodInstrumentsList receive Me in their constructors and
''' report package changes back through OnPackageSelectionChanged.
''' </summary>
Public Class VendorFoodInstrumentGeneration
    Inherits ViewModelBase
    Implements INotShowVendorHeader

#Region "Variables"
    Private m_ShowPopup As Boolean

    ''' <summary>
    ''' The first and last dates to spend are kept one month apart by each other's setters.
    ''' Initialize seeds them from today when unset, and they are copied onto every generated
    ''' instrument and educational buy.
    ''' </summary>
    Private m_FirstDateToSpend As DateTime?
    Private m_LastDateToSpend As DateTime?
    ''' <summary>
    ''' Created up front so the Clear in the participant loaders always has a list instance to
    ''' empty.
    ''' </summary>
    Private m_FictionalParticipants As New List(Of MockParticipant)

    Private m_SelectedFictionalParticipant As MockParticipant
    Private m_FictionalParticipant As FictionalParticipant
    Private m_IsEditExistingParticipant As Boolean
    Private m_MockParticipantModel As MockParticipant
    ''' <summary>
    ''' Set only by the constructor that takes a vendor; ProcessEducationalBuy reads its ID for each
    ''' educational buy.
    ''' </summary>
    Private m_CurrentVendorModel As Model.Vendor
    ''' <summary>
    ''' Serial-number range returned by GenerateComplianceBuyFoodInstruments. Both ends must be
    ''' above zero before GeneratedComplianceBuyFoodInstruments returns anything.
    ''' </summary>
    Private m_StartingSerialNumber As Int64
    Private m_EndingSerialNumber As Int64
    Private m_StandardPackageCount As Integer
    Private m_PrintConfirmation As Boolean
    Private m_PopupPrintConfirmationVM As ComplianceBuyPrintConfirmation
    Private m_VendorManualFoodInstrumentsList As ObservableCollection(Of VendorManualFoodInstrument)
    ''' <summary>
    ''' Package row currently selected in the grid. Setting it through the property reloads
    ''' FoodInstrumentDetailList and the milk calculator.
    ''' </summary>
    Private m_SelectedVendorManualFoodInstruemnt As VendorManualFoodInstrument
    Private m_IsStandardFoodPackageSelected As Boolean
    Private m_IsPrintVisible As Boolean
    Private m_IsIssueIdentityCardVisible As Boolean
    ''' <summary>
    ''' Standard package templates, loaded lazily; StandardFoodPackages refetches them whenever the
    ''' list is empty.
    ''' </summary>
    Private m_StandardFoodPackages As List(Of ManualTemplate)
    ''' <summary>
    ''' Scratch copy of the selected row's package. It is written only by CalculateMilkSubstitution
    ''' and reset at the start of each calculation.
    ''' </summary>
    Private m_SelectedStandardFoodPackage As ManualTemplate
    ''' <summary>
    ''' Pending removals: the row or line chosen for removal is held in these two fields while the
    ''' confirmation box is open, and the matching close handler reads it back.
    ''' </summary>
    Private m_FoodPackageTobeDeleted As Object
    Private m_FoodInstrumentDetailTobeDeleted As Object
    ''' <summary>
    ''' Instrument most recently built from a package's default prescription in
    ''' GetFoodInstrumentDetailBySelectedStandardFoodPackage.
    ''' </summary>
    Private m_FoodInstrument As FoodInstrument
    ''' <summary>
    ''' Once a row has been selected, this refers to that row's own VendorFoodInstrumentDetails
    ''' collection. Lines added through OnAddNew therefore belong to that row.
    ''' </summary>
    Private m_FoodInstrumentDetailList As ObservableCollection(Of VendorFoodInstrumentDetail)
    ''' <summary>
    ''' Instruments to be generated or printed. PrintEducationalBuy replaces the list and
    ''' PrintComplianceBuy clears it before refilling.
    ''' </summary>
    Private m_FoodInstrumentPackageList As IList(Of FoodInstrument)
    Private m_PrinterFlag As Boolean = True
    Private m_IsEducationalBuy As Boolean = False
    Private m_PageTitle As String = "Compliance Buy"
    Private m_Header As String
    ''' <summary>
    ''' Set after a print attempt so OnDoneCommand can skip its confirmation prompt.
    ''' </summary>
    Private m_Printed As Boolean = False
    ''' <summary>
    ''' Clinic of the selected participant, looked up in the SelectedFictionalParticipant setter.
    ''' Its IsEBTEnabled flag chooses between the EBT and the printing flows.
    ''' </summary>
    Private m_MockParticipantClinic As Model.Clinic
    Private m_IssueNewIDCard As IssueNewIDCardForMockParticipantVM
    Private m_EBTErrorCode As String = "0000"
    ''' <summary>
    ''' Result of the last benefit issuance. ShowEBTFoodIssuanceMessage interprets it to decide
    ''' between the failure popup and the success reset.
    ''' </summary>
    Private m_EBTResponse As New FoodIssuanceReturnObject
    Private m_CurrentVendor As Model.Vendor

    ''' <summary>
    ''' Active EBT cards per mock participant as (participant ID, card issuance ID, card number,
    ''' issuance created date). It stays Nothing unless EBT is enabled in the system configuration.
    ''' OnGetLatestEBTCard edits it under SyncLock from a background task.
    ''' </summary>
    Private m_ActiveCardDetails As List(Of Tuple(Of Integer, Integer, String, DateTime))
    Private ReadOnly m_MessageBoxVM As MessageBoxVM
    ''' <summary>
    ''' Cache behind FoodCategories, dropped by OnPackageChanged.
    ''' </summary>
    Private m_FoodCategories As IList(Of FoodCategory)
    Private m_NewItemCategory As FoodCategory
    Private m_NewItemSubcategory As FoodSubcategory
    Private m_NewItemQuantity As String
    Private m_SelectedFoodInstrumentDetail As VendorFoodInstrumentDetail
    Private m_ShowMilkSubstitutionCalculator As Boolean

#End Region


#Region "Const"


#End Region


#Region "Constructor"
    ''' <summary>
    ''' Compliance-buy entry point. It takes the vendor from VendorShell.CurrentVendor, loads the
    ''' compliance-buy participants before Initialize, and leaves IsEducationalBuy False, so
    ''' printing follows the compliance path.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        HelpLink = Help.Generate_Compliance_Buy_Instruments
        m_CurrentVendor = VendorShell.CurrentVendor

        GetFictioanlParticipantsForCompliance()
        Me.Initialize()
        ListenforErrorChanges = True
        Me.Header = "Generate Compliance Buy Food Instrument"
        ' Publishes the page title to whichever listener shows it; the Header property only feeds
        ' this view's own binding.
        EventAggregatorservice.EventService.GetEvent(Of SetPageTitleEvent).Publish("Generate Compliance Buy Instruments")
        m_MessageBoxVM = New MessageBoxVM
        MyBase.MessageBoxVM = m_MessageBoxVM
    End Sub
    ''' <summary>
    ''' m_IsEducationalBuy is set before Initialize so that InitializeActiveCardDetails loads card
    ''' details for the right kind of mock participant. When IsEducationalBuy is False, this
    ''' constructor loads no participants and the help link keeps the base class value.
    ''' </summary>
    Public Sub New(Vendor As Model.Vendor, IsEducationalBuy As Boolean)
        MyBase.New()

        If IsEducationalBuy Then HelpLink = Help.Educational_Buy
        m_IsEducationalBuy = IsEducationalBuy
        m_CurrentVendorModel = Vendor
        If m_IsEducationalBuy Then GetFictioanlParticipantsForEducationalBuy()

        Me.Initialize()
        ListenforErrorChanges = True
        Me.Header = "Educational Buy"
        Me.PageTitle = "Educational Buy"


        EventAggregatorservice.EventService.GetEvent(Of SetPageTitleEvent).Publish("Generate Educational Buy Instruments")

        ' The message box view model is attached last; neither constructor shows a message before
        ' this point.
        m_MessageBoxVM = New MessageBoxVM
        MyBase.MessageBoxVM = m_MessageBoxVM
    End Sub

#End Region
    ''' <summary>
    ''' Cached until OnPackageChanged clears it. With a standard package whose template carries a
    ''' food classification, only the categories allowed for that classification are offered;
    ''' otherwise all categories are offered. The selected row is read only on the first access
    ''' after a reset, so the cache reflects whichever row was selected then.
    ''' </summary>
    Public ReadOnly Property FoodCategories As IList(Of FoodCategory)
        Get
            If m_FoodCategories Is Nothing Then
                If IsStandardPackageSelected Then
                    If SelectedVendorManualFoodInstruemnt IsNot Nothing AndAlso SelectedVendorManualFoodInstruemnt.SelectedStandardFoodPackage IsNot Nothing AndAlso SelectedVendorManualFoodInstruemnt.SelectedStandardFoodPackage.FoodClassificationID.HasValue Then
                        Dim FoodClassificationID = SelectedVendorManualFoodInstruemnt.SelectedStandardFoodPackage.FoodClassificationID.Value
                        m_FoodCategories = FoodCategory.GetAllAllowablePerClassification(FoodClassificationID)
                    Else
                        m_FoodCategories = FoodCategory.GetAllFoodCategories()
                    End If
                Else
                    m_FoodCategories = FoodCategory.GetAllFoodCategories()


                End If
            End If
            Return m_FoodCategories
        End Get
    End Property

    ''' <summary>
    ''' Recomputed on every read, and Nothing until a category is chosen. In standard-package mode,
    ''' the category's subcategories that are active today are kept only when their translated ID
    ''' appears among the FoodSubcategoryID values of the foods allowed for the package
    ''' classification. Otherwise every allowed subcategory of the category is listed. Both paths
    ''' sort by Description.
    ''' </summary>
    Public ReadOnly Property FoodSubcategories As IList(Of FoodSubcategory)
        Get
            If NewItemCategory IsNot Nothing Then
                If IsStandardPackageSelected And SelectedVendorManualFoodInstruemnt IsNot Nothing AndAlso SelectedVendorManualFoodInstruemnt.SelectedStandardFoodPackage IsNot Nothing AndAlso SelectedVendorManualFoodInstruemnt.SelectedStandardFoodPackage.FoodClassificationID.HasValue Then
                    Dim FoodClassificationID = SelectedVendorManualFoodInstruemnt.SelectedStandardFoodPackage.FoodClassificationID.Value
                    Dim FoodSubcategoriesFiltered = New List(Of FoodSubcategory)
                    Dim AllSubCategories As IList(Of FoodSubcategory) = NewItemCategory.GetActiveFoodSubcategories(TormevoDate.Today)
                    Dim AllSubCategoriesByClassification = Food.GetAllAllowableFood(FoodClassificationID)
                    For Each fsub As FoodSubcategory In AllSubCategories
                        ' The subcategory IDs of the category and the IDs on Food records are
                        ' compared only after ConvertFoodSubcategoryIDBack maps one onto the
                        ' other.
                        Dim fsubTranslate = FoodPrescriptionDetail.ConvertFoodSubcategoryIDBack(fsub.ID)
                        If AllSubCategoriesByClassification.Select(Function(_f) _f.FoodSubcategoryID).Contains(fsubTranslate) Then
                            FoodSubcategoriesFiltered.Add(fsub)
                        End If
                    Next

                    Return FoodSubcategoriesFiltered.OrderBy(Function(o) o.Description).ToList
                Else
                    Return FoodSubcategory.GetAllFoodSubcategoriesAllowed(NewItemCategory.ID).OrderBy(Function(o) o.Description).ToList
                End If
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Raising FoodSubcategories makes the subcategory list re-evaluate for the new category. An
    ''' error is cleared only for a real choice, so setting Nothing from OnClearAddNew leaves an
    ''' existing error in place.
    ''' </summary>
    Public Property NewItemCategory As FoodCategory
        Get
            Return m_NewItemCategory
        End Get
        Set(value As FoodCategory)
            m_NewItemCategory = value

            RaisePropertyChanged("NewItemCategory")
            RaisePropertyChanged("FoodSubcategories")

            If m_NewItemCategory IsNot Nothing Then
                ClearValidationErrors("NewItemCategory")
            End If

        End Set
    End Property

    ''' <summary>
    ''' Choosing a subcategory fills the maximum and unit-of-measure texts for the selected row's
    ''' package and resets the quantity to zero. With no subcategory, no row or no package, both
    ''' texts are blanked. The notifications are raised by hand because the three companion
    ''' properties are auto-properties that raise nothing themselves.
    ''' </summary>
    Public Property NewItemSubcategory As FoodSubcategory
        Get
            Return m_NewItemSubcategory
        End Get
        Set(value As FoodSubcategory)
            m_NewItemSubcategory = value

            If value IsNot Nothing AndAlso SelectedVendorManualFoodInstruemnt IsNot Nothing AndAlso SelectedVendorManualFoodInstruemnt.SelectedStandardFoodPackage IsNot Nothing Then
                Dim FoodClassificationID = SelectedVendorManualFoodInstruemnt.SelectedStandardFoodPackage.FoodClassificationID.Value
                ' The maximum text is computed against the package's food classification; see
                ' MaximumQuantityString for its format.
                NewItemMax = MaximumQuantityString(FoodClassificationID, m_NewItemSubcategory)
                NewItemUOM = m_NewItemSubcategory.UnitOfMeasure.Name
            Else
                NewItemMax = String.Empty
                NewItemUOM = String.Empty

            End If
            NewItemQuantity = 0
            RaisePropertyChanged("NewItemSubcategory")
            RaisePropertyChanged("NewItemMax")
            RaisePropertyChanged("NewItemUOM")
            RaisePropertyChanged("NewItemQuantity")

            If m_NewItemSubcategory IsNot Nothing Then
                ClearValidationErrors("NewItemSubcategory")
            End If

        End Set

    End Property
    ''' <summary>
    ''' Written only by CalculateMilkSubstitution, which shows the calculator whenever a line is
    ''' milk or can substitute for milk.
    ''' </summary>
    Public Property ShowMilkSubstitutionCalculator() As Boolean
        Get
            Return m_ShowMilkSubstitutionCalculator
        End Get
        Private Set(value As Boolean)
            m_ShowMilkSubstitutionCalculator = value
            RaisePropertyChanged("ShowMilkSubstitutionCalculator")

        End Set
    End Property
    ''' <summary>
    ''' Plain auto-property. ValidateNewItemField accepts values above zero and up to 99999.99.
    ''' </summary>
    Public Property NewItemQuantity As Decimal

    Public Property NewItemMax As String

    Public Property NewItemUOM As String

    Public Property Header As String
        Get
            Return m_Header
        End Get
        Set(value As String)
            m_Header = value
            RaisePropertyChanged("Header")
        End Set
    End Property

    ''' <summary>
    ''' Proxies the selected row's Comments: reads give an empty string and writes are dropped while
    ''' no row is selected. ConvertToFoodInstrumentModel later saves each row's comments as a
    ''' comment thread.
    ''' </summary>
    Public Property Comments As String
        Get
            If IsNothing(m_SelectedVendorManualFoodInstruemnt) Then
                Return String.Empty
            Else
                Return m_SelectedVendorManualFoodInstruemnt.Comments
            End If
        End Get
        Set(value As String)
            If Not IsNothing(m_SelectedVendorManualFoodInstruemnt) Then
                m_SelectedVendorManualFoodInstruemnt.Comments = value
                RaisePropertyChanged("Comments")
            End If
        End Set
    End Property

    Public Overrides Property PageTitle As String
        Get
            Return m_PageTitle
        End Get
        Set(value As String)
            m_PageTitle = value
            RaisePropertyChanged("PageTitle")
        End Set
    End Property
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
        End Set
    End Property

    ''' <summary>
    ''' Setting the first date recomputes the last date as one month later less a day. A first date
    ''' on the 15th gives the 14th of the next month. The 31st of a month followed by a 30-day month
    ''' gives the 29th, because AddMonths first clamps to the 30th. Clearing the first date leaves
    ''' the last date as it was.
    ''' </summary>
    Public Property FirstDateToSpend As DateTime?
        Get
            Return m_FirstDateToSpend
        End Get
        Set(value As DateTime?)
            ' Drops any error recorded against the old value so the new one is judged afresh at
            ' print time.
            ClearValidationErrors("FirstDateToSpend")
            m_FirstDateToSpend = value
            PageIsDirty = True
            If m_FirstDateToSpend.HasValue Then
                m_LastDateToSpend = m_FirstDateToSpend.Value.AddMonths(1).AddDays(-1)
            End If
            RaisePropertyChanged("FirstDateToSpend")
            RaisePropertyChanged("LastDateToSpend")
        End Set
    End Property
    ''' <summary>
    ''' This is the reverse rule: the first date becomes one month earlier plus a day, so a last
    ''' date on the 14th gives the 15th of the previous month. AddMonths throws when the result
    ''' would fall before DateTime.MinValue. The Catch then passes the same value to the
    ''' FirstDateToSpend setter, which derives a new last date from it.
    ''' </summary>
    Public Property LastDateToSpend As DateTime?
        Get
            Return m_LastDateToSpend
        End Get
        Set(value As DateTime?)
            ClearValidationErrors("LastDateToSpend")
            m_LastDateToSpend = value
            PageIsDirty = True
            If m_LastDateToSpend.HasValue Then
                Try
                    m_FirstDateToSpend = m_LastDateToSpend.Value.AddMonths(-1).AddDays(1)
                Catch
                    FirstDateToSpend = value
                End Try
            End If
            RaisePropertyChanged("LastDateToSpend")
            RaisePropertyChanged("FirstDateToSpend")
        End Set
    End Property
    ''' <summary>
    ''' No notification is raised here; OnAddFictionalParticipant and OnEditFictionalParticipant
    ''' raise FictionalParticipant themselves after configuring the popup.
    ''' </summary>
    Public Property FictionalParticipant As FictionalParticipant
        Get
            Return m_FictionalParticipant
        End Get
        Set(value As FictionalParticipant)
            m_FictionalParticipant = value
        End Set
    End Property
    Public Property FictionalParticipants As List(Of MockParticipant)
        Get
            Return m_FictionalParticipants
        End Get
        Set(value As List(Of MockParticipant))
            m_FictionalParticipants = value
            RaisePropertyChanged("FictionalParticipants")
        End Set
    End Property

    Public Property FictionalParticipantModel As MockParticipant
        Get
            Return m_MockParticipantModel
        End Get
        Set(value As MockParticipant)
            m_MockParticipantModel = value
            RaisePropertyChanged("FictionalParticipantModel")
        End Set
    End Property
    Public Property CurrentVendorModel As Model.Vendor
        Get
            Return m_CurrentVendorModel
        End Get
        Set(value As Model.Vendor)
            m_CurrentVendorModel = value
        End Set
    End Property

    ''' <summary>
    ''' Selecting a participant looks up its clinic first, because ShowEBTDetails and
    ''' OnFictionalParticipantSelectionChanged both read that clinic. Setting Nothing keeps the
    ''' previous clinic in m_MockParticipantClinic. ShowEBTDetails still reads False then, because
    ''' it checks the participant before the clinic. The raised names cover every property derived
    ''' from the selection.
    ''' </summary>
    Public Property SelectedFictionalParticipant As MockParticipant
        Get
            Return m_SelectedFictionalParticipant
        End Get
        Set(value As MockParticipant)
            ClearValidationErrors("SelectedFictionalParticipant")
            m_SelectedFictionalParticipant = value
            If value IsNot Nothing Then
                m_MockParticipantClinic = Model.Clinic.GetClinicByID(SelectedFictionalParticipant.ClinicID)
                OnFictionalParticipantSelectionChanged()
            End If
            PageIsDirty = True

            RaisePropertyChanged("SelectedFictionalParticipant")
            RaisePropertyChanged("IsIssueIdentityCardVisible")
            RaisePropertyChanged("ShowEBTDetails")
            RaisePropertyChanged("IssueIdentityCardCommandHeader")
        End Set
    End Property

    ''' <summary>
    ''' Records which participant popup mode was opened last: False after OnAddFictionalParticipant
    ''' and True after OnEditFictionalParticipant.
    ''' </summary>
    Public ReadOnly Property IsEditExistingParticipant As Boolean
        Get
            Return m_IsEditExistingParticipant
        End Get
    End Property

    Public Property PrinterFlag As Boolean
        Get
            Return m_PrinterFlag
        End Get
        Set(value As Boolean)
            m_PrinterFlag = value
        End Set
    End Property
    Public Property IsEducationalBuy As Boolean
        Get
            Return m_IsEducationalBuy
        End Get
        Set(value As Boolean)
            m_IsEducationalBuy = value
        End Set
    End Property



    Public Property IssueNewIDCard As IssueNewIDCardForMockParticipantVM
        Get
            Return m_IssueNewIDCard
        End Get
        Set(value As IssueNewIDCardForMockParticipantVM)
            m_IssueNewIDCard = value
            RaisePropertyChanged("IssueNewIDCard")
        End Set
    End Property
    ''' <summary>
    ''' True only when a participant is selected and its clinic's IsEBTEnabled is True; an unset
    ''' flag counts as False. It drives the card command header, the EBT branch in
    ''' OnIssueNewCardSave and the dates-to-spend lookup.
    ''' </summary>
    Public ReadOnly Property ShowEBTDetails As Boolean
        Get
            Return SelectedFictionalParticipant IsNot Nothing AndAlso m_MockParticipantClinic.IsEBTEnabled.GetValueOrDefault()
        End Get
    End Property
    Private m_ActiveEBTCardNumber As String
    ''' <summary>
    ''' An empty value makes IssueCard issue a first card; any other value makes it request a
    ''' replacement of this number.
    ''' </summary>
    Public Property ActiveEBTCardNumber As String
        Get
            Return m_ActiveEBTCardNumber
        End Get
        Private Set(value As String)
            m_ActiveEBTCardNumber = value
            RaisePropertyChanged("ActiveEBTCardNumber")
        End Set
    End Property

    Private m_CardHolderName As String
    Public Property CardHolderName As String
        Get
            Return m_CardHolderName
        End Get
        Private Set(value As String)
            m_CardHolderName = value
            RaisePropertyChanged("CardHolderName")
        End Set
    End Property

    Private m_IssuedDate As DateTime?
    Public Property IssuedDate As DateTime?
        Get
            Return m_IssuedDate
        End Get
        Private Set(value As DateTime?)
            m_IssuedDate = value
            RaisePropertyChanged("IssuedDate")
        End Set
    End Property
    ''' <summary>
    ''' Re-read whenever SelectedFictionalParticipant changes, since its setter raises this name.
    ''' </summary>
    Public ReadOnly Property IssueIdentityCardCommandHeader As String
        Get
            Return If(ShowEBTDetails, "Issue EBT Card", "Issue Identity Card")

        End Get
    End Property

    Public ReadOnly Property NoActiveEBTCardsMessage As String
        Get
            Return StringTable.ComplianceBuy.InformationalMessages.NoActiveEBTCards
        End Get
    End Property

    Private m_ShowActiveEBTCards As Boolean
    Public Property ShowActiveEBTCards As Boolean
        Get
            Return m_ShowActiveEBTCards
        End Get
        Set(value As Boolean)
            m_ShowActiveEBTCards = value
            RaisePropertyChanged("ShowActiveEBTCards")
        End Set
    End Property

    Public ReadOnly Property FoodBenefitsNotIssuedMessage As String
        Get
            Return StringTable.ComplianceBuy.InformationalMessages.FoodBenefitsNotIssued
        End Get
    End Property

    ''' <summary>
    ''' False for both Nothing and an empty list. The FoodIssuanceDatesToSpend setter raises this
    ''' name so the panel hides or shows together with the data.
    ''' </summary>
    Public ReadOnly Property ShowFoodIssuanceDatesToSpend As Boolean
        Get
            Return FoodIssuanceDatesToSpend IsNot Nothing AndAlso FoodIssuanceDatesToSpend.Any()

        End Get
    End Property

    Private m_FoodIssuanceDatesToSpend As List(Of Tuple(Of DateTime, DateTime))
    ''' <summary>
    ''' Each tuple holds the first and last date to spend of one unexpired issued instrument of the
    ''' selected participant.
    ''' </summary>
    Public Property FoodIssuanceDatesToSpend As List(Of Tuple(Of DateTime, DateTime))
        Get
            Return m_FoodIssuanceDatesToSpend
        End Get
        Private Set(value As List(Of Tuple(Of DateTime, DateTime)))
            m_FoodIssuanceDatesToSpend = value
            RaisePropertyChanged("FoodIssuanceDatesToSpend")
            RaisePropertyChanged("ShowFoodIssuanceDatesToSpend")
        End Set
    End Property
    Private m_ResponseMessagePopup As EBTResponseMessagePopup
    ''' <summary>
    ''' A change is raised only for a different instance, so assigning the popup that is already
    ''' shown does not refresh the view.
    ''' </summary>
    Public Property ResponseMessagePopup As EBTResponseMessagePopup
        Get
            Return m_ResponseMessagePopup
        End Get
        Set(value As EBTResponseMessagePopup)
            If Not Object.ReferenceEquals(m_ResponseMessagePopup, value) Then
                m_ResponseMessagePopup = value
                RaisePropertyChanged("ResponseMessagePopup")
            End If
        End Set
    End Property

#Region "Commands"

    ''' <summary>
    ''' Each read builds a fresh RelayCommand whose can-execute test asks SecurityManager whether
    ''' the given permission code is read-only. The add and edit participant commands share one
    ''' code, and the same code is handed to the popup they open.
    ''' </summary>
    Public ReadOnly Property NavToFictionalParticipant As ICommand
        Get
            Return New RelayCommand(AddressOf OnAddFictionalParticipant, Function() Not SecurityManager.IsReadOnly(20025, False))
        End Get
    End Property
    Public ReadOnly Property NavToEditFictionalParticipant As ICommand
        Get
            Return New RelayCommand(AddressOf OnEditFictionalParticipant, Function() Not SecurityManager.IsReadOnly(20025, False))
        End Get
    End Property
    ''' <summary>
    ''' Uses its own permission code, which OnIssueIdentityCard also stamps on the card popup.
    ''' </summary>
    Public ReadOnly Property IssueIdentityCardCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnIssueIdentityCard, Function() Not SecurityManager.IsReadOnly(20080, False))
        End Get
    End Property

    ''' <summary>
    ''' The clear and add commands carry no can-execute condition; OnAddNew does its own validation.
    ''' </summary>
    Public ReadOnly Property ClearAddNewCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnClearAddNew)
        End Get
    End Property

    Public ReadOnly Property AddNewCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnAddNew)
        End Get
    End Property
#End Region

#Region "Events"

    Public Event CancelButtonPressed()
#End Region

#Region "Methods"

    ''' <summary>
    ''' Formats "maximum / medical documentation quantity" for the Food record that matches the
    ''' classification and subcategory, passing both values through the subcategory's prescription
    ''' quantity formatter. Without a matching Food it returns N/A. Both lines added by hand and
    ''' lines seeded from a package use this text.
    ''' </summary>
    Private Function MaximumQuantityString(FoodClassificationID As Integer, subcategory As FoodSubcategory) As String

        Dim f As Food = Food.GetFoodByFoodClassificationAndFoodSubcategory(FoodClassificationID, subcategory.ID)

        Dim s As String = "N/A"

        If f IsNot Nothing Then
            s = $"{subcategory.GetQuantityStringbyCategoryCodeForPrescription(f.MaximumQuantity)} / {subcategory.GetQuantityStringbyCategoryCodeForPrescription(f.MedicalDocumentationQuantity.Value)}"
        End If

        Return s

    End Function

    ''' <summary>
    ''' Clear empties the previous list instance before the freshly loaded list replaces it. The
    ''' setter already raises FictionalParticipants, so the explicit notification repeats it.
    ''' </summary>
    Public Sub GetFictioanlParticipantsForEducationalBuy()
        FictionalParticipants.Clear()
        FictionalParticipants = MockParticipant.GetEducationalBuyParticipants.ToList()
        RaisePropertyChanged("FictionalParticipants")
    End Sub

    ''' <summary>
    ''' Compliance-buy counterpart of the loader above, with the same clear-then-replace sequence.
    ''' </summary>
    Public Sub GetFictioanlParticipantsForCompliance()
        FictionalParticipants.Clear()
        FictionalParticipants = MockParticipant.GetComplianceBuyParticipants.ToList()
        RaisePropertyChanged("FictionalParticipants")
    End Sub

    ''' <summary>
    ''' Opens the participant popup in add mode. The popup receives Me and a callback that runs
    ''' UpdateEBA(False). The EBA request is therefore built from the popup's own clinic and
    ''' participant model, and a failure popup reopens this popup when cancelled.
    ''' </summary>
    Private Sub OnAddFictionalParticipant(NavigateTo As Object)

        m_IsEditExistingParticipant = False
        m_FictionalParticipant = New FictionalParticipant(Me)
        m_FictionalParticipant.AppPermissionCode = 20025
        m_FictionalParticipant.EBTUpdateEBA = Function() UpdateEBA(False)
        m_FictionalParticipant.ShowPopup = True
        RaisePropertyChanged("FictionalParticipant")
    End Sub

    ''' <summary>
    ''' Opens the same popup in edit mode, and does nothing while no participant is selected.
    ''' </summary>
    Private Sub OnEditFictionalParticipant(NavigateTo As Object)

        If SelectedFictionalParticipant IsNot Nothing Then
            m_IsEditExistingParticipant = True
            m_FictionalParticipant = New FictionalParticipant(Me)
            m_FictionalParticipant.AppPermissionCode = 20025
            m_FictionalParticipant.EBTUpdateEBA = Function() UpdateEBA(False)
            m_FictionalParticipant.ShowPopup = True
            RaisePropertyChanged("FictionalParticipant")
        End If
    End Sub

    Private Sub OnIssueIdentityCard(NavigateTo As Object)
        ' A new card popup is built on each call, carrying the selected participant, the EBT mode
        ' and the current card number. It shares this page's message box and routes its save to
        ' OnIssueNewCardSave.
        Me.IssueNewIDCard = New IssueNewIDCardForMockParticipantVM(SelectedFictionalParticipant, ShowEBTDetails, ActiveEBTCardNumber) With {.AppPermissionCode = 20080, .MessageBoxVM = Me.MessageBoxVM}
        AddHandler IssueNewIDCard.SaveButtonPressed, AddressOf OnIssueNewCardSave
        IssueNewIDCard.ShowPopup = True
    End Sub
    ''' <summary>
    ''' Clearing the category is enough to reset the add row: the category setter raises
    ''' FoodSubcategories, which reads Nothing without a category. NewItemSubcategory itself is not
    ''' set here.
    ''' </summary>
    Private Sub OnClearAddNew(NavigateTo As Object)
        NewItemCategory = Nothing
    End Sub

    ''' <summary>
    ''' Validates all three add fields, then requires that the detail list already holds lines,
    ''' which means a package row has been selected and seeded. The new line is appended to the
    ''' selected row's detail collection and wired to recompute milk totals when its substitution
    ''' changes. It is then selected and folded into the milk calculator before the add fields are
    ''' cleared.
    ''' </summary>
    Private Sub OnAddNew(NavigateTo As Object)
        If ValidateNewAddition() Then
            If FoodInstrumentDetailList Is Nothing OrElse FoodInstrumentDetailList.Count < 1 Then
                ShowMessageBox("Please select Package", "Add Food Instrument Detail", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
                Exit Sub
            End If
            ' The quantity is kept both as a decimal on the model line and as a string on the
            ' vendor line; CreateFoodInstruments and ProcessEducationalBuy later parse the string.
            Dim newInstrumentDetail = New FoodInstrumentDetail With {.FoodSubcategory = NewItemSubcategory, .Quantity = NewItemQuantity}
            Dim newVendorDetail = New VendorFoodInstrumentDetail With {.FoodInstrumentDetail = newInstrumentDetail, .Quantity = NewItemQuantity.ToString, .MaximumQuantityDisplayValue = NewItemMax}
            AddHandler newVendorDetail.OnMilkSubstitution, AddressOf CalculateMilkSubstitution
            FoodInstrumentDetailList.Add(newVendorDetail)

            SelectedFoodInstrumentDetail = newVendorDetail
            CalculateMilkSubstitution()
            OnClearAddNew(Nothing)
        End If
        ' The summary follows IsValid after the attempt, so it also appears when validation
        ' failed.
        IsValidationErrorSummaryVisible = Not IsValid
    End Sub

    Private Function ValidateNewAddition() As Boolean
        ' And rather than AndAlso, so every field is checked and all three errors can be shown at
        ' once.
        Return ValidateNewItemField("NewItemCategory") And ValidateNewItemField("NewItemSubcategory") And ValidateNewItemField("NewItemQuantity")
    End Function

    ''' <summary>
    ''' Checks one page-level field and adds an error when it fails. It never clears errors;
    ''' PrintFoodInstruments clears them before CheckPreSaveValidation calls this.
    ''' </summary>
    Private Sub Validate(propertyName As String)

        Select Case propertyName
            Case "FirstDateToSpend"
                If Not FirstDateToSpend.HasValue Then
                    AddValidationError("FirstDateToSpend", StringTable.EducationalBuy.ValidationErrorMessages.EmptyFirstDateToSpend, MessageType.Erratum)
                Else
                    ' Years outside 1753 through 9999 are rejected.
                    If FirstDateToSpend.Value.Year < 1753 Or FirstDateToSpend.Value.Year > 9999 Then
                        AddValidationError("FirstDateToSpend", StringTable.EducationalBuy.ValidationErrorMessages.FirstDateToSpendOutOfRange, MessageType.Erratum)
                    End If
                End If

            Case "LastDateToSpend"
                If Not LastDateToSpend.HasValue Then
                    AddValidationError("LastDateToSpend", StringTable.EducationalBuy.ValidationErrorMessages.EmptyLastDateToSpend, MessageType.Erratum)
                Else
                    ' When FirstDateToSpend is empty, the lifted comparison yields Nothing, which
                    ' If treats as False, so only the range check runs.
                    If LastDateToSpend < FirstDateToSpend Then
                        AddValidationError("LastDateToSpend", StringTable.EducationalBuy.ValidationErrorMessages.LastDateToSpendTooEarly, MessageType.Erratum)
                    Else
                        If LastDateToSpend.Value.Year < 1753 Or LastDateToSpend.Value.Year > 9999 Then
                            AddValidationError("LastDateToSpend", StringTable.EducationalBuy.ValidationErrorMessages.LastDateToSpendOutOfRange, MessageType.Erratum)
                        End If
                    End If
                End If
            Case "SelectedFictionalParticipant"
                If SelectedFictionalParticipant Is Nothing Then
                    AddValidationError("SelectedFictionalParticipant", StringTable.EducationalBuy.ValidationErrorMessages.SelectFictionalParticipant, MessageType.Erratum)
                End If
        End Select
    End Sub


    ''' <summary>
    ''' Clears the field's previous error first, so a corrected field loses its message. The
    ''' quantity must be above zero and at most 99999.99: 0 and 100000 fail, while 0.5 and 99999.99
    ''' pass.
    ''' </summary>
    Private Function ValidateNewItemField(PropertyName As String) As Boolean

        ClearValidationErrors(PropertyName)

        Select Case PropertyName
            Case "NewItemCategory"
                If NewItemCategory Is Nothing Then
                    AddValidationError(PropertyName, StringTable.Food.FoodPrescription.ValidationErrorMessages.SelectFoodCategory, MessageType.Erratum)
                    Return False
                End If
            Case "NewItemSubcategory"
                If NewItemSubcategory Is Nothing Then
                    AddValidationError(PropertyName, StringTable.Food.FoodPrescription.ValidationErrorMessages.SelectFoodSubcategory, MessageType.Erratum)
                    Return False
                End If
            Case "NewItemQuantity"
                If NewItemQuantity <= Decimal.Zero Or String.IsNullOrEmpty(CStr(NewItemQuantity)) Then
                    AddValidationError(PropertyName, StringTable.Food.FoodPrescription.ValidationErrorMessages.QuantityGreaterThanZero, MessageType.Erratum)
                    Return False
                ElseIf NewItemQuantity > 99999.99D Then
                    AddValidationError(PropertyName, StringTable.Food.FoodPrescription.ValidationErrorMessages.QuantityLessThan, MessageType.Erratum)

                    Return False
                End If

        End Select

        Return True

    End Function

    ''' <summary>
    ''' Closes the card popup, then branches on ShowEBTDetails: EBT clinics go through
    ''' OnIssueEBTCard, and others record a plain card issuance from inventory. A Nothing result
    ''' means no ID cards are in stock, and a zero ID means the save failed. Only a saved issuance
    ''' clears the dirty flag.
    ''' </summary>
    Private Sub OnIssueNewCardSave()

        IssueNewIDCard.ShowPopup = False   'now close the popup window

        If ShowEBTDetails Then
            OnIssueEBTCard()

        Else
            Dim issuance As CardIssuance = New CardIssuance
            issuance = issuance.IssueCardForMockParticipant(IssueNewIDCard.CardNumber, SelectedFictionalParticipant, ProductTypes.Card)

            If IsNothing(issuance) Then
                ShowMessageBox("ID Cards are not availble in Inventory Product", "Note", MessageBoxButton.OK, MessageBoxImage.Information, AddressOf OnMessageBoxClosed, False)
                Exit Sub
            End If
            If issuance.ID <> 0 Then
                PostStatusMessage(String.Format(StringTable.IDCardIssuance.NewCardIssued, IssueNewIDCard.CardNumber))
                PageIsDirty = False
            Else
                PostStatusMessage(StringTable.IDCardIssuance.ErrorOnSaving)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Yes reopens the card popup through OnIssueIdentityCard; No and Cancel both only clear
    ''' ShowPopup.
    ''' </summary>
    Private Sub OnReIssueEBTCard(e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
            OnIssueIdentityCard(Nothing)
        ElseIf e.Result = MessageBoxResult.No Then
            ShowPopup = False
        ElseIf e.Result = MessageBoxResult.Cancel Then
            ShowPopup = False
        End If
    End Sub

    ''' <summary>
    ''' Copies one active-card tuple into the display properties, with the card number from Item3
    ''' and the issue date from Item4, or blanks them when there is none. The holder name comes from
    ''' the selected participant in both cases, so a participant must be selected.
    ''' </summary>
    Private Sub UpdateActiveCardDetails(Details As Tuple(Of Integer, Integer, String, DateTime))
        If Details IsNot Nothing Then
            ActiveEBTCardNumber = Details.Item3
            CardHolderName = SelectedFictionalParticipant.FullName
            IssuedDate = Details.Item4
            ShowActiveEBTCards = True
        Else
            ShowActiveEBTCards = False
            ActiveEBTCardNumber = String.Empty
            CardHolderName = SelectedFictionalParticipant.FullName
            IssuedDate = Nothing


        End If

    End Sub

    ''' <summary>
    ''' For EBT participants, this loads the dates to spend of their unexpired issued instruments.
    ''' When active-card tracking was loaded, it also refreshes the latest card in the background.
    ''' For other participants the dates are cleared.
    ''' </summary>
    Private Sub OnFictionalParticipantSelectionChanged()

        If ShowEBTDetails Then
            FoodIssuanceDatesToSpend = SelectedFictionalParticipant.GetDatesToSpendForUnExpiredIssuedFoodInstruments
            If m_ActiveCardDetails IsNot Nothing Then
                StartAsynchronousTasks({AddressOf OnGetLatestEBTCard})
            End If
        Else
            FoodIssuanceDatesToSpend = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Runs as an asynchronous task. It captures the participant at the start so a later change of
    ''' selection cannot mix records. The display is updated only if that same participant is still
    ''' selected once the lock is held.
    ''' </summary>
    Private Sub OnGetLatestEBTCard()
        Dim participant = SelectedFictionalParticipant
        Dim CardDetails = CardIssuance.GetLatestMockParticipantCardIssuance(participant)

        SyncLock m_ActiveCardDetails

            Dim existingDetails = m_ActiveCardDetails.Find(Function(e) e.Item1 = participant.ID)

            ' Reconciles the cached entry with the latest issuance. No card now removes the entry,
            ' a card without an entry adds one, and both present replace the entry so a re-issued
            ' number or date is picked up. With neither, existingDetails stays Nothing and the
            ' display is blanked.
            If existingDetails IsNot Nothing AndAlso CardDetails Is Nothing Then
                'No longer has an active EBT card.
                m_ActiveCardDetails.Remove(existingDetails)
                existingDetails = Nothing
            ElseIf existingDetails Is Nothing AndAlso CardDetails IsNot Nothing Then
                'Newly issued EBT card.
                existingDetails = Tuple.Create(participant.ID, CardDetails.Item2.ID, CardDetails.Item1, CardDetails.Item2.CreatedDate)
                m_ActiveCardDetails.Add(existingDetails)
            ElseIf existingDetails IsNot Nothing AndAlso CardDetails IsNot Nothing Then
                ' Has been re-issued a new EBT card or card status has changed
                m_ActiveCardDetails.Remove(existingDetails)
                existingDetails = Tuple.Create(participant.ID, CardDetails.Item2.ID, CardDetails.Item1, CardDetails.Item2.CreatedDate)
                m_ActiveCardDetails.Add(existingDetails)
            End If

            If participant IsNot Nothing AndAlso SelectedFictionalParticipant IsNot Nothing AndAlso participant.ID = SelectedFictionalParticipant.ID Then

                UpdateActiveCardDetails(existingDetails)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' The card-issue path uses the selected participant and its clinic, reloaded here. The popup
    ''' path uses the clinic and participant model held by the open FictionalParticipant popup, so
    ''' that popup must exist.
    ''' </summary>
    Private Function CreateEBTUpdateEBARequest(IsIssueCard As Boolean) As EBTUpdateEBARequest
        If IsIssueCard Then
            Dim participantClinic As Model.Clinic = Model.Clinic.GetClinic(SelectedFictionalParticipant.ClinicID)

            Return New EBTUpdateEBARequest(participantClinic, SelectedFictionalParticipant)
        Else
            Return New EBTUpdateEBARequest(FictionalParticipant.SelectedClinic, FictionalParticipant.MockParticipantModel)
        End If
    End Function

    ''' <summary>
    ''' Carries the new card number typed in the card popup, together with the participant's clinic.
    ''' </summary>
    Private Function CreateEBTCardIssuanceRequest() As EBTCardIssuanceRequest
        Dim participantClinic As Model.Clinic = Model.Clinic.GetClinic(SelectedFictionalParticipant.ClinicID)

        Return New EBTCardIssuanceRequest(IssueNewIDCard.CardNumber, participantClinic, SelectedFictionalParticipant)
    End Function
    ''' <summary>
    ''' Combines the old and new card numbers from the popup, the ID of the participant's latest
    ''' card issuance and the chosen deactivation reason. CShort throws if that reason ID falls
    ''' outside the Short range. IssueCard takes this path only when ActiveEBTCardNumber is filled.
    ''' </summary>
    Private Function CreateEBTCardReplacementRequest() As EBTCardReplacementRequest
        Dim latestCardIssuance = CardIssuance.GetLatestMockParticipantCardIssuance(SelectedFictionalParticipant)
        Dim participantClinic As Model.Clinic = Model.Clinic.GetClinic(SelectedFictionalParticipant.ClinicID)

        Return New EBTCardReplacementRequest(IssueNewIDCard.OldCardNumber, IssueNewIDCard.CardNumber, participantClinic, SelectedFictionalParticipant, latestCardIssuance.Item2.ID, CShort(IssueNewIDCard.SelectedDeactivateReason.ID))
    End Function

    ''' <summary>
    ''' Hides whichever popup sent the request, so only one popup is on screen, and shows the
    ''' request with its response. The optional cancelAction runs when the response popup is
    ''' cancelled; callers use it to reopen the hidden popup for another try.
    ''' </summary>
    Private Sub ShowEBTResponseFailure(request As Object, response As EBTResponseMessage, IsIssueCard As Boolean, Optional cancelAction As Action = Nothing)
        If IsIssueCard Then
            IssueNewIDCard.ShowPopup = False
        Else
            FictionalParticipant.ShowPopup = False
        End If

        ResponseMessagePopup = New EBTResponseMessagePopup(request, response)

        If cancelAction IsNot Nothing Then AddHandler ResponseMessagePopup.PopupCancelled, Sub() cancelAction.Invoke()
        ResponseMessagePopup.ShowPopup = True
    End Sub

    ''' <summary>
    ''' Closes the card popup and marks the page clean after posting the status text.
    ''' </summary>
    Private Sub ShowEBTResponseSuccess(statusMessage As String)
        PostStatusMessage(statusMessage)

        IssueNewIDCard.ShowPopup = False
        PageIsDirty = False
    End Sub

    ''' <summary>
    ''' Sends a create-or-update EBA request and returns whether it succeeded. On failure the
    ''' response popup is shown, and cancelling it reopens the card popup or the participant popup,
    ''' matching IsIssueCard. The participant popup calls this through its EBTUpdateEBA callback,
    ''' and OnIssueEBTCard calls it before requesting a card.
    ''' </summary>
    Private Function UpdateEBA(IsIssueCard As Boolean) As Boolean
        Dim request = CreateEBTUpdateEBARequest(IsIssueCard)
        Dim response = DataServicesFactory.GetFoodDataService().CreateOrUpdateEBA(request)

        If EBTResponseMessage.IsFailure(response) Then
            If IsIssueCard Then
                ShowEBTResponseFailure(request, response, IsIssueCard, Sub()
                                                                           IssueNewIDCard.ShowPopup = True
                                                                       End Sub)
            Else
                ShowEBTResponseFailure(request, response, IsIssueCard, Sub()
                                                                           FictionalParticipant.ShowPopup = True
                                                                       End Sub)
            End If

            Return False
        Else
            Return True
        End If

    End Function


    ''' <summary>
    ''' Issues a first card when no card number is displayed; otherwise it replaces the displayed
    ''' card. On success the display properties are filled locally from the popup's number and the
    ''' current time rather than re-read, the card popup closes and the page is marked clean. On
    ''' failure, cancelling the response popup reopens the card popup.
    ''' </summary>
    Private Function IssueCard() As Boolean
        Dim request As Object
        Dim response As EBTResponseMessage = Nothing


        If String.IsNullOrWhiteSpace(ActiveEBTCardNumber) Then
            Dim issuanceRequest As EBTCardIssuanceRequest = CreateEBTCardIssuanceRequest()

            request = issuanceRequest
            response = DataServicesFactory.GetFoodDataService().IssueEBTCard(issuanceRequest)
        Else
            Dim replaceRequest = CreateEBTCardReplacementRequest()

            request = replaceRequest
            response = DataServicesFactory.GetFoodDataService().ReplaceEBTCard(replaceRequest)
        End If

        If EBTResponseMessage.IsFailure(response) Then
            ShowEBTResponseFailure(request, response, True, Sub()
                                                                IssueNewIDCard.ShowPopup = True
                                                            End Sub)
            Return False
        Else
            IssuedDate = TormevoDateTime.Now
            CardHolderName = SelectedFictionalParticipant.FullName
            ActiveEBTCardNumber = IssueNewIDCard.CardNumber
            ShowActiveEBTCards = True
            ShowEBTResponseSuccess(StringTable.EBTCardIssuance.ValidationErrorMessages.EBTCardIssued)
            Return True
        End If
    End Function

    ''' <summary>
    ''' The EBA update must succeed before a card is requested. After a successful card, the whole
    ''' active-card cache is reloaded from the store.
    ''' </summary>
    Private Sub OnIssueEBTCard()
        If UpdateEBA(True) Then
            If IssueCard() Then
                InitializeActiveCardDetails()
            End If
        End If
    End Sub

#End Region

#Region "Food"
    ''' <summary>
    ''' Filled by GenerateComplianceBuyFoodInstruments from the range the model layer returns, and
    ''' passed to the print confirmation popup.
    ''' </summary>
    Public Property StartingSerialNumber As Int64
        Get
            Return m_StartingSerialNumber
        End Get
        Set(value As Int64)
            m_StartingSerialNumber = value
        End Set
    End Property
    Public Property EndingSerialNumber As Int64
        Get
            Return m_EndingSerialNumber
        End Get
        Set(value As Int64)
            m_EndingSerialNumber = value
        End Set
    End Property
    ''' <summary>
    ''' Created on first read. PrintEducationalBuy and PrintComplianceBuy rebuild it on every print.
    ''' </summary>
    Public Property FoodInstrumentList As IList(Of FoodInstrument)
        Get
            If m_FoodInstrumentPackageList Is Nothing Then
                m_FoodInstrumentPackageList = New List(Of FoodInstrument)
            End If
            Return m_FoodInstrumentPackageList
        End Get
        Set(value As IList(Of FoodInstrument))
            m_FoodInstrumentPackageList = value
        End Set
    End Property

    Public Property PrintConfirmation As Boolean
        Get
            Return m_PrintConfirmation
        End Get
        Set(value As Boolean)
            m_PrintConfirmation = value
        End Set
    End Property
    Public Property PopupPrintConfirmationVM As ComplianceBuyPrintConfirmation
        Get
            Return m_PopupPrintConfirmationVM
        End Get
        Set(value As ComplianceBuyPrintConfirmation)
            m_PopupPrintConfirmationVM = value
            RaisePropertyChanged("PopupPrintConfirmationVM")
        End Set
    End Property
    ''' <summary>
    ''' Adds every package row's errors to the page's own, so the single Any check in
    ''' PrintFoodInstruments covers both the rows and the page.
    ''' </summary>
    Public Overrides ReadOnly Property ValidationErrors As IEnumerable(Of Tuple(Of String, MessageType))
        Get
            Dim errors = MyBase.ValidationErrors
            For Each item In VendorManualFoodInstrumentsList
                errors = errors.Concat(item.ValidationErrors)
            Next
            Return errors
        End Get
    End Property
    ''' <summary>
    ''' Reloads from FoodIssuance whenever the cached list is missing or empty, so an empty result
    ''' is retried on the next read.
    ''' </summary>
    Public Property StandardFoodPackages As List(Of ManualTemplate)
        Get
            If m_StandardFoodPackages Is Nothing Then
                m_StandardFoodPackages = New List(Of ManualTemplate)
                m_StandardFoodPackages = FoodIssuance.GetStandardPackageTypes
            Else
                If Not m_StandardFoodPackages.Any Then
                    m_StandardFoodPackages = FoodIssuance.GetStandardPackageTypes
                End If
            End If
            Return m_StandardFoodPackages
        End Get
        Set(value As List(Of ManualTemplate))
            m_StandardFoodPackages = value
        End Set
    End Property
    ''' <summary>
    ''' Created on first read, so callers can add rows without a null check.
    ''' </summary>
    Public Property VendorManualFoodInstrumentsList As ObservableCollection(Of VendorManualFoodInstrument)
        Get
            If m_VendorManualFoodInstrumentsList Is Nothing Then
                m_VendorManualFoodInstrumentsList = New ObservableCollection(Of VendorManualFoodInstrument)
            End If
            Return m_VendorManualFoodInstrumentsList
        End Get
        Set(value As ObservableCollection(Of VendorManualFoodInstrument))
            m_VendorManualFoodInstrumentsList = value
            RaisePropertyChanged("VendorManualFoodInstrumentsList")
        End Set
    End Property
    ''' <summary>
    ''' The order matters: the detail list must point at the new row's lines before
    ''' CalculateMilkSubstitution reads it. Setting Nothing leaves FoodInstrumentDetailList pointing
    ''' at the previous row's lines.
    ''' </summary>
    Public Property SelectedVendorManualFoodInstruemnt As VendorManualFoodInstrument
        Get
            Return m_SelectedVendorManualFoodInstruemnt
        End Get
        Set(value As VendorManualFoodInstrument)
            m_SelectedVendorManualFoodInstruemnt = value
            GetFoodInstrumentDetailBySelectedStandardFoodPackage()
            CalculateMilkSubstitution()
            RaisePropertyChanged("FoodInstrumentDetailList")
            RaisePropertyChanged("IsPrintVisible")
            RaisePropertyChanged("Comments")
        End Set
    End Property

    Public Property SelectedFoodInstrumentDetail As VendorFoodInstrumentDetail
        Get
            Return m_SelectedFoodInstrumentDetail
        End Get
        Set(value As VendorFoodInstrumentDetail)
            m_SelectedFoodInstrumentDetail = value
            RaisePropertyChanged("SelectedFoodInstrumentDetail")
        End Set
    End Property
    Public ReadOnly Property FoodInstrument As FoodInstrument
        Get
            Return m_FoodInstrument
        End Get
    End Property
    ''' <summary>
    ''' Builds an unsaved instrument in Created status with serial number 0 for the template. It
    ''' gets one line per default prescription food of the template's classification, at that food's
    ''' initial quantity. The template must carry a classification, since its Value is read.
    ''' </summary>
    Private Function GetEducationalBuyFoodInstrument(selectedManualTemplate As ManualTemplate) As FoodInstrument
        Dim newFoodInstrument As New FoodInstrument
        Dim defaultFoodPrescriptionList As List(Of Food)

        With newFoodInstrument
            .SerialNumber = 0
            .ctFICreationStatusID = FoodInstrumentCreationStatus.Created
            .ManualTemplateID = selectedManualTemplate.ID

        End With
        defaultFoodPrescriptionList = Food.GetDefaultFoodPrescription(selectedManualTemplate.FoodClassificationID.Value)

        For Each defaultFoodPrescription As Food In defaultFoodPrescriptionList
            Dim newDetail As New FoodInstrumentDetail

            newDetail.FoodInstrumentID = newFoodInstrument.ID
            newDetail.FoodSubcategoryID = defaultFoodPrescription.FoodSubcategoryID

            newDetail.Quantity = defaultFoodPrescription.InitialQuantity

            newFoodInstrument.FoodInstrumentDetails.Add(newDetail)
        Next
        Return newFoodInstrument
    End Function

    ''' <summary>
    ''' Seeds a row's lines from its package only once. While IsDetailListNew is True and a package
    ''' is chosen, default lines are built and appended to the row, then the flag is cleared; later
    ''' selections of the row reuse its edited lines. Either way, FoodInstrumentDetailList ends up
    ''' as the row's own collection.
    ''' </summary>
    Private Sub GetFoodInstrumentDetailBySelectedStandardFoodPackage()
        If SelectedVendorManualFoodInstruemnt IsNot Nothing Then

            If SelectedVendorManualFoodInstruemnt.SelectedStandardFoodPackage IsNot Nothing AndAlso SelectedVendorManualFoodInstruemnt.IsDetailListNew Then

                m_FoodInstrument = GetEducationalBuyFoodInstrument(SelectedVendorManualFoodInstruemnt.SelectedStandardFoodPackage)

                Dim ServiceDateToPrint As Date = TormevoDate.Today
                If m_FoodInstrument.FirstUseDate.HasValue Then ServiceDateToPrint = m_FoodInstrument.FirstUseDate.Value
                Dim PrintedDate As Date = TormevoDateTime.Now
                If m_FoodInstrument.IssuedDate.HasValue Then PrintedDate = m_FoodInstrument.IssuedDate.Value

                For Each item In m_FoodInstrument.FoodInstrumentDetails
                    Dim detailItem As New VendorFoodInstrumentDetail
                    detailItem.FoodInstrumentDetail = item
                    detailItem.SerialNumber = m_FoodInstrument.SerialNumber

                    ' A line whose subcategory cannot be loaded, including when the lookup throws,
                    ' is left out of the row.
                    If item.FoodSubcategory Is Nothing AndAlso item.FoodSubcategoryID > 0 Then
                        Try
                            item.FoodSubcategory = FoodSubcategory.GetFoodSubcategory(item.FoodSubcategoryID)
                        Catch
                        End Try
                    End If
                    If item.FoodSubcategory IsNot Nothing Then
                        ' The display quantity goes through the subcategory's prescription
                        ' formatter; the printing paths later parse this string back into a
                        ' decimal.
                        detailItem.Quantity = item.FoodSubcategory.GetQuantityStringbyCategoryCodeForPrescription(item.Quantity)
                        detailItem.MaximumQuantityDisplayValue = MaximumQuantityString(SelectedVendorManualFoodInstruemnt.SelectedStandardFoodPackage.FoodClassificationID.Value, item.FoodSubcategory)
                        ' Each seeded line recomputes the milk totals when its substitution
                        ' changes, in the same way as lines added by hand.
                        AddHandler detailItem.OnMilkSubstitution, AddressOf CalculateMilkSubstitution
                        SelectedVendorManualFoodInstruemnt.VendorFoodInstrumentDetails.Add(detailItem)
                    End If
                Next
                SelectedVendorManualFoodInstruemnt.IsDetailListNew = False

                FoodInstrumentDetailList = SelectedVendorManualFoodInstruemnt.VendorFoodInstrumentDetails
            Else
                FoodInstrumentDetailList = SelectedVendorManualFoodInstruemnt.VendorFoodInstrumentDetails
            End If
        End If
    End Sub


    Public Property IsStandardPackageSelected As Boolean
        Get
            Return m_IsStandardFoodPackageSelected
        End Get
        Set(value As Boolean)
            m_IsStandardFoodPackageSelected = value
            RaisePropertyChanged("IsStandardPackageSelected")
        End Set
    End Property
    Public Property FoodInstrumentDetailList As ObservableCollection(Of VendorFoodInstrumentDetail)
        Get
            If m_FoodInstrumentDetailList Is Nothing Then
                m_FoodInstrumentDetailList = New ObservableCollection(Of VendorFoodInstrumentDetail)
            End If
            Return m_FoodInstrumentDetailList
        End Get
        Set(value As ObservableCollection(Of VendorFoodInstrumentDetail))
            m_FoodInstrumentDetailList = value
            RaisePropertyChanged("FoodInstrumentDetailList")
        End Set
    End Property
    Public Property IsPrintVisible As Boolean
        Get
            If VendorManualFoodInstrumentsList.Any AndAlso FoodInstrumentDetailList.Any Then

                Return True
            End If
            Return False
        End Get
        Set(value As Boolean)
            m_IsPrintVisible = value
            RaisePropertyChanged("IsPrintVisible")
        End Set
    End Property
    Public Property IsIssueIdentityCardVisible As Boolean
        Get
            If SelectedFictionalParticipant IsNot Nothing Then
                Return True
            End If
            Return False
        End Get
        Set(value As Boolean)
            m_IsIssueIdentityCardVisible = value
            RaisePropertyChanged("IsIssueIdentityCardVisible")
        End Set
    End Property
    Public ReadOnly Property GetMockParticipantClinic As Model.Clinic
        Get
            Return m_MockParticipantClinic
        End Get
    End Property
    Private m_ThreadedCommentsVM As ThreadedComments
    Public ReadOnly Property ThreadedCommentsVM As ThreadedComments
        Get
            If m_ThreadedCommentsVM Is Nothing Then
                m_ThreadedCommentsVM = New ThreadedComments()
            End If
            Return m_ThreadedCommentsVM
        End Get
    End Property
    Public Property TotalMilkAvailable As Decimal
    Public Property MilkPrescribed As Decimal
    Public Property MilkSubstitution As Decimal
    Public Property MilkRemaining As Decimal
    Public Property UOM As String

    ''' <summary>
    ''' Resets the five totals. If the selected row has a classified package and at least one milk
    ''' line, it then sets the allowed milk for the classification, sums the milk line quantities,
    ''' adds each substitute line's quantity times its rate, and subtracts. Example: allowed 10,
    ''' milk lines of 4 and 2, and one substitute line of 4 at rate 0.5 give prescribed 6,
    ''' substitution 2 and remaining 2. The unit comes from the first milk line.
    ''' </summary>
    Protected Sub CalculateMilkSubstitution()
        m_SelectedStandardFoodPackage = Nothing
        If SelectedVendorManualFoodInstruemnt IsNot Nothing Then
            m_SelectedStandardFoodPackage = SelectedVendorManualFoodInstruemnt.SelectedStandardFoodPackage
        End If

        TotalMilkAvailable = 0
        MilkPrescribed = 0
        MilkSubstitution = 0
        MilkRemaining = 0
        UOM = Nothing

        If m_SelectedStandardFoodPackage IsNot Nothing AndAlso m_SelectedStandardFoodPackage.FoodClassificationID.HasValue Then

            Dim MilkFIDetail = FoodInstrumentDetailList.Where(Function(_Item)
                                                                  Return _Item.FoodInstrumentDetail.FoodSubcategory IsNot Nothing AndAlso _Item.FoodInstrumentDetail.FoodSubcategory.IsMilk()
                                                              End Function).FirstOrDefault
            If Not MilkFIDetail Is Nothing Then

                TotalMilkAvailable = FoodPrescription.DetermineMilkQuantityForDefaultPrescription(m_SelectedStandardFoodPackage.FoodClassificationID.Value)

                MilkPrescribed = FoodInstrumentDetailList.Where(Function(_Item)
                                                                    Return _Item.FoodInstrumentDetail.FoodSubcategory.IsMilk
                                                                End Function).Sum(Function(_Item)
                                                                                      Return CDec(_Item.Quantity)
                                                                                  End Function)

                MilkSubstitution = FoodInstrumentDetailList.Where(Function(_Item)
                                                                      Return Not (_Item.FoodInstrumentDetail.FoodSubcategory.IsMilk) AndAlso _Item.FoodInstrumentDetail.FoodSubcategory.CanSubstituteForMilk
                                                                  End Function).Select(Function(_Item)
                                                                                           Return CDec(_Item.Quantity) * (_Item.FoodInstrumentDetail.FoodSubcategory.MilkSubstitutionRate)
                                                                                       End Function).Sum

                UOM = MilkFIDetail.FoodInstrumentDetail.FoodSubcategory.UnitOfMeasure.Name

                MilkRemaining = TotalMilkAvailable - (MilkPrescribed + MilkSubstitution)

            End If
        End If

        ' The calculator is shown whenever any line is milk or can substitute for milk, even when
        ' no totals were computed above. The totals are auto-properties, hence the explicit
        ' notifications.
        Dim MilkSubstitutionVisibile = FoodInstrumentDetailList.Where(Function(_Item)
                                                                          Return _Item.FoodInstrumentDetail.FoodSubcategory IsNot Nothing AndAlso (_Item.FoodInstrumentDetail.FoodSubcategory.CanSubstituteForMilk Or _Item.FoodInstrumentDetail.FoodSubcategory.IsMilk)
                                                                      End Function).Select(Function(_Item)
                                                                                               Return _Item
                                                                                           End Function).Count()
        ShowMilkSubstitutionCalculator = (MilkSubstitutionVisibile > 0)
        RaisePropertyChanged("TotalMilkAvailable")
        RaisePropertyChanged("MilkPrescribed")
        RaisePropertyChanged("MilkSubstitution")
        RaisePropertyChanged("MilkRemaining")
        RaisePropertyChanged("UOM")
    End Sub

    ''' <summary>
    ''' Raised by a package row when its package changes. Dropping the cache makes FoodCategories
    ''' reload against the newly chosen classification.
    ''' </summary>
    Public Sub OnPackageChanged()
        m_FoodCategories = Nothing
        RaisePropertyChanged("FoodCategories")
    End Sub

    ''' <summary>
    ''' Clears errors, turns on standard-package mode, and seeds default dates if unset: today
    ''' through one month later less a day. It then adds one package row with a count of 1, wired to
    ''' OnPackageChanged and marked clean so an untouched screen does not trigger the cancel prompt.
    ''' Finally it loads active-card tracking. Rows are appended without clearing, so each call adds
    ''' another row.
    ''' </summary>
    Public Sub Initialize()
        ClearAllValidationErrors()
        IsStandardPackageSelected = True
        If Not m_FirstDateToSpend.HasValue Then
            m_FirstDateToSpend = TormevoDate.Today
        End If
        If Not m_LastDateToSpend.HasValue AndAlso m_FirstDateToSpend.HasValue Then
            m_LastDateToSpend = m_FirstDateToSpend.Value.AddMonths(1).AddDays(-1)
        End If

        ' Templates are fetched directly here rather than through the StandardFoodPackages cache.
        Dim packageTypes = FoodIssuance.GetStandardPackageTypes()
        Dim vendorFoodInstrument As New VendorManualFoodInstrument(Me) With {.StandardFoodPackages = packageTypes, .StandardFoodPackageCount = 1}

        AddHandler vendorFoodInstrument.OnPackageSelectionChanged, AddressOf OnPackageChanged
        If VendorManualFoodInstrumentsList Is Nothing Then
            VendorManualFoodInstrumentsList = New ObservableCollection(Of VendorManualFoodInstrument)()
        End If
        vendorFoodInstrument.PageIsDirty = False
        VendorManualFoodInstrumentsList.Add(vendorFoodInstrument)
        InitializeActiveCardDetails()
    End Sub

    ''' <summary>
    ''' Leaves m_ActiveCardDetails as it was when EBT is off. OnFictionalParticipantSelectionChanged
    ''' then finds Nothing and skips the background card refresh.
    ''' </summary>
    Private Sub InitializeActiveCardDetails()
        If SystemConfiguration.Current.IsEBTEnabled Then
            m_ActiveCardDetails = MockParticipant.GetMockParticipantsActiveCardDetails(IsEducationalBuy)
        End If
    End Sub

    ''' <summary>
    ''' Adds an empty row that shares the cached template list and starts with a count of 1. Unlike
    ''' the row from Initialize, it marks the page dirty, so cancelling afterwards asks for
    ''' confirmation.
    ''' </summary>
    Private Sub AddPackage()
        Dim vendorManualFoodInstrumentItem As New VendorManualFoodInstrument(Me)
        AddHandler vendorManualFoodInstrumentItem.OnPackageSelectionChanged, AddressOf OnPackageChanged
        With vendorManualFoodInstrumentItem
            .StandardFoodPackages = StandardFoodPackages
            .StandardFoodPackageCount = 1
        End With
        If VendorManualFoodInstrumentsList Is Nothing Then
            VendorManualFoodInstrumentsList = New ObservableCollection(Of VendorManualFoodInstrument)()
        End If
        VendorManualFoodInstrumentsList.Add(vendorManualFoodInstrumentItem)
        PageIsDirty = True
        RaisePropertyChanged("VendorManualFoodInstrumentsList")
        RaisePropertyChanged("IsPrintVisible")
    End Sub

    ''' <summary>
    ''' Overload with the object parameter that RelayCommand hands over.
    ''' </summary>
    Private Sub AddPackage(Value As Object)
        AddPackage()
    End Sub

    ''' <summary>
    ''' The page's own flag is checked first, then the rows are polled through
    ''' CheckGridsPageIsDirty. Only when both are clean does it navigate back without asking.
    ''' </summary>
    Private Sub OnCancel(NavigateTo As Object)
        If Not PageIsDirty Then
            CheckGridsPageIsDirty()
        End If
        If PageIsDirty Then
            ShowMessageBox(StringTable.Food.FoodInstrument.PromptMessages.ConfirmCancelWithoutPrinting, "Cancel", MessageBoxButton.YesNo, MessageBoxImage.Question, Nothing, AddressOf OnMessageBoxOkcancel, False, False)
        Else
            PageIsDirty = False
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Only Yes leaves the page; the dirty flag is cleared first so navigation is not held up by
    ''' it.
    ''' </summary>
    Private Sub OnMessageBoxOkcancel(Param As MessageBoxButtonPressedEventArgs)
        If Param.Result = MessageBoxResult.Yes Then
            PageIsDirty = False
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Stops at the first dirty row, since one is enough to require the prompt.
    ''' </summary>
    Private Sub CheckGridsPageIsDirty()
        If m_VendorManualFoodInstrumentsList IsNot Nothing AndAlso m_VendorManualFoodInstrumentsList.Any Then
            For Each i In m_VendorManualFoodInstrumentsList
                If i.PageIsDirty Then
                    PageIsDirty = True
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' A Yes answer leads to OnMessageBoxYesNoClosed, which navigates to the vendor folder.
    ''' </summary>
    Private Sub ShowPrintConfirmationMessageBox()
        ShowMessageBox(StringTable.Food.FoodInstrument.PromptMessages.FoodInstrumentPrintSuccess, "Food Instrument Print Success", MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf OnMessageBoxYesNoClosed, False)
    End Sub
    ''' <summary>
    ''' Interprets m_EBTResponse. A failure means an unrecoverable failure for compliance buys, or a
    ''' communication failure for cash value. Cash value then posts a failed status, while
    ''' compliance buys post the count of automatically voided instruments when it is above zero.
    ''' Both show the adjust-benefits requests and responses in the popup.
    ''' </summary>
    Private Sub ShowEBTFoodIssuanceMessage(foodInstrumentType As FoodInstrumentTypeEnum)
        If (m_EBTResponse.IsUnrecoverableFailure AndAlso foodInstrumentType = FoodInstrumentTypeEnum.ComplianceBuy) OrElse (Not m_EBTResponse.IsSuccessfullyCommunicated AndAlso foodInstrumentType = FoodInstrumentTypeEnum.CashValue) Then
            If foodInstrumentType = FoodInstrumentTypeEnum.CashValue Then
                PostStatusMessage(StringTable.EBT.InformationMessages.EBTBenefitsIssuedFailed)
            Else
                Dim voidedFoodInstrumentCount = m_EBTResponse.GetAutomaticallyVoidedFoodInstrumentCount

                If voidedFoodInstrumentCount > 0 Then
                    PostStatusMessage(String.Format(StringTable.Food.FoodInstrument.InformationMessages.EBTFoodBenefitsVoidedConfirmation, voidedFoodInstrumentCount, 0))
                End If
            End If

            ResponseMessagePopup = New EBTResponseMessagePopup(m_EBTResponse.EBTResponses.GetRequests(Of EBTAdjustBenefitsRequest)(), m_EBTResponse.EBTResponses.GetResponses(Of EBTAdjustBenefitsRequest)())
            ResponseMessagePopup.ShowPopup = True
        Else
            ' On success, compliance-buy instruments still in Created status within the generated
            ' serial range are marked Printed and saved; for cash value the fetched list is not
            ' iterated. The screen is then reset: rows, lines and instruments are cleared and the
            ' participant is deselected.
            Dim mockFoodInstruments = Me.GeneratedComplianceBuyFoodInstruments(True)
            Select Case foodInstrumentType
                Case FoodInstrumentTypeEnum.ComplianceBuy
                    For Each mockFoodInstrument As FoodInstrument In mockFoodInstruments
                        mockFoodInstrument.ctFICreationStatusID = FoodInstrumentCreationStatus.Printed
                        mockFoodInstrument.Save(0)
                    Next
            End Select

            PostStatusMessage(StringTable.EBT.InformationMessages.EBTBenefitsIssuedSucessfully)
            VendorManualFoodInstrumentsList.Clear()
            FoodInstrumentDetailList.Clear()
            FoodInstrumentList.Clear()
            SelectedFictionalParticipant = Nothing ' Reset Fictional Participant list
        End If
    End Sub

    ''' <summary>
    ''' Yes clears the dirty flag and publishes navigation to the vendor folder; any other answer
    ''' stays on the page.
    ''' </summary>
    Private Sub OnMessageBoxYesNoClosed(Param As MessageBoxButtonPressedEventArgs)
        If Param.Result = MessageBoxResult.Yes Then
            PageIsDirty = False
            EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent).Publish(CType("VendorFolder", NavMgrNavigationPayload))
        End If
    End Sub

    ''' <summary>
    ''' PrinterFlag stays False during validation and becomes True only once validation passes.
    ''' Errors from the page or any row block printing and show the summary. Otherwise the
    ''' educational or compliance path runs, m_Printed is set so OnDoneCommand skips its prompt, and
    ''' the page is marked clean.
    ''' </summary>
    Private Sub PrintFoodInstruments(Value As Object)
        PrinterFlag = False
        ClearAllValidationErrors()
        CheckPreSaveValidation()
        If ValidationErrors.Any Then
            IsValidationErrorSummaryVisible = True
            Exit Sub
        Else
            IsValidationErrorSummaryVisible = False
        End If

        PrinterFlag = True
        If m_IsEducationalBuy Then
            PrintEducationalBuy()
        Else
            PrintComplianceBuy()
        End If
        m_Printed = True


        PageIsDirty = False
    End Sub
#Region "Generate Educational Buy Food Instrument"

    ''' <summary>
    ''' Each educational buy is saved first, online or against the disconnected server ID, and the
    ''' saved copy becomes an in-memory instrument. EBT clinics then issue cash-value benefits for
    ''' the participant's family identifier. Other clinics print checks and vouchers and offer to
    ''' return to the vendor folder.
    ''' </summary>
    Private Sub PrintEducationalBuy()

        FoodInstrumentList = New List(Of FoodInstrument)

        For Each teb In ProcessEducationalBuy()

            If DisconnectedParameters.Online Then
                teb = EducationalBuy.InsertOrUpdateEducationalBuy(teb)
            Else
                teb = EducationalBuy.InsertOrUpdateEducationalBuy(DisconnectedParameters.DisconnectedServerID, teb)
            End If

            AddFoodInstrumentToFoodInstrumentListForEducationalBuy(teb)
        Next

        If Not FoodInstrumentList.Any Then
            ShowPackagEmptyMessage()
            Exit Sub
        End If

        If m_MockParticipantClinic.IsEBTEnabled Then
            ' Online issuance passes 1 as the server ID; disconnected issuance passes the
            ' configured disconnected server ID.
            Dim ServerID = If(DisconnectedParameters.Online, 1, DisconnectedParameters.DisconnectedServerID)

            m_EBTResponse = FoodInstrument.IssueEBTFoodBenefitsByMockParticipantIdentifier(ServerID, m_MockParticipantClinic.ID, SelectedFictionalParticipant.FamilyIdentifier, FoodInstrumentList.ToList(), FoodInstrumentTypeEnum.CashValue)

            ShowEBTFoodIssuanceMessage(FoodInstrumentTypeEnum.CashValue)
        Else
            'non-ebt flow
            Dim printProcess As New CheckProcess
            printProcess.PrintMockParticipantFoodInstrumentsAndCashValueVouchers(FoodInstrumentList.ToList(), SelectedFictionalParticipant, m_MockParticipantClinic)
            ShowPrintConfirmationMessageBox()
        End If

    End Sub

    ''' <summary>
    ''' Expands each row that has a package and a positive count into that many identical
    ''' educational buys. Example: a row with count 3 and two lines yields three buys, each with one
    ''' buy detail for the template and two food detail lines. Dates, serial number and EBT fields
    ''' are filled only when the row has lines.
    ''' </summary>
    Private Function ProcessEducationalBuy() As List(Of EducationalBuy)
        Dim educationalBuys As New List(Of EducationalBuy)
        For Each StandardPackage In VendorManualFoodInstrumentsList
            If StandardPackage.SelectedStandardFoodPackage IsNot Nothing Then
                If StandardPackage.StandardFoodPackageCount > 0 Then
                    Dim Count = StandardPackage.StandardFoodPackageCount
                    For Index = 0 To Count - 1
                        Dim newEducationalBuy As New EducationalBuy
                        newEducationalBuy.VendorID = m_CurrentVendorModel.ID
                        newEducationalBuy.MockParticipantID = SelectedFictionalParticipant.ID
                        Dim buyDetail As New EducationalBuyDetail
                        With buyDetail
                            .EducationalBuyID = newEducationalBuy.ID
                            .ManualTemplateID = StandardPackage.SelectedStandardFoodPackage.ID
                            If StandardPackage.VendorFoodInstrumentDetails.Any Then
                                ' The serial number comes from the row's first line. Seeded lines
                                ' carry the instrument's serial number, which
                                ' GetEducationalBuyFoodInstrument sets to 0.
                                .FISerialNumber = StandardPackage.VendorFoodInstrumentDetails(0).SerialNumber
                                .FirstUseDate = FirstDateToSpend
                                .LastUseDate = LastDateToSpend
                                If m_MockParticipantClinic.IsEBTEnabled Then
                                    .ctEBTErrorCodeID = EBTConfiguration.GetSuccessfulErrorCodeId()
                                    .IsSuccessfullyCommunicated = False
                                End If
                            End If

                        End With
                        newEducationalBuy.EducationalBuyDetails.Add(buyDetail)
                        For Each Item In StandardPackage.VendorFoodInstrumentDetails
                            Dim eduFoodInstrumentDetail As New EducationalBuyFoodInstrumentDetail
                            With eduFoodInstrumentDetail
                                .EducationalBuyID = newEducationalBuy.ID
                                .FoodSubcategoryID = Item.FoodInstrumentDetail.FoodSubcategoryID

                                ' Cash-value lines are entered in dollars and stored in cents, so
                                ' an entry of 12.50 becomes 1250.
                                If Item.FoodInstrumentDetail.FoodSubcategory.IsFruitAndVegetablesCashValue Then
                                    'Params changed to conversion/type safe way -- not using Decimal Culture
                                    .Quantity = Convert.ToDecimal(FormatNumber(Item.Quantity)) * 100
                                Else
                                    .Quantity = CDec(Item.Quantity)
                                End If
                            End With
                            newEducationalBuy.EducationalBuyFoodInstrumentDetails.Add(eduFoodInstrumentDetail)
                        Next
                        educationalBuys.Add(newEducationalBuy)
                    Next
                End If
            End If
        Next

        Return educationalBuys
    End Function
    ''' <summary>
    ''' Converts one saved buy into an in-memory instrument for printing or EBT issuance, taking the
    ''' template and serial number from its first detail. ProcessEducationalBuy adds exactly one
    ''' detail to every buy, so that detail is present. The issued and first-use dates both come
    ''' from FirstDateToSpend.
    ''' </summary>
    Private Sub AddFoodInstrumentToFoodInstrumentListForEducationalBuy(buy As EducationalBuy)
        Dim vm As EducationalBuy = buy
        Dim mockFoodInstrument As New FoodInstrument
        With mockFoodInstrument
            .MockParticipantID = vm.MockParticipantID
            .ManualTemplateID = vm.EducationalBuyDetails(0).ManualTemplateID
            .SerialNumber = vm.EducationalBuyDetails(0).FISerialNumber
            .PrintName = SelectedFictionalParticipant.FullNameToPrintOnCheck
            .FirstName = SelectedFictionalParticipant.FirstNameMiddleInitial
            .LastName = SelectedFictionalParticipant.LastName
            If FirstDateToSpend.HasValue Then
                .IssuedDate = FirstDateToSpend.Value
                .FirstUseDate = FirstDateToSpend.Value
            End If
            If LastDateToSpend.HasValue Then
                .LastUseDate = LastDateToSpend.Value
            End If
        End With

        For Each eduFoodInstrumentDetail In vm.EducationalBuyFoodInstrumentDetails
            ' Lines with zero or negative quantity are dropped, so a row whose lines were all
            ' emptied yields an instrument without lines.
            If eduFoodInstrumentDetail.Quantity > 0 Then ' only add if quantity is > 0
                Dim fieduFoodInstrumentDetail = New FoodInstrumentDetail
                fieduFoodInstrumentDetail.FoodSubcategoryID = eduFoodInstrumentDetail.FoodSubcategoryID
                fieduFoodInstrumentDetail.Quantity = eduFoodInstrumentDetail.Quantity
                mockFoodInstrument.FoodInstrumentDetails.Add(fieduFoodInstrumentDetail)
            End If
        Next

        FoodInstrumentList.Add(mockFoodInstrument)
    End Sub


#End Region

#Region "Generate Compliance Buy Food Instruments"
    ''' <summary>
    ''' Builds Count preview helpers for one row. Each is dated with the page's first and last dates
    ''' and the participant's print names, and aggregates the row's lines whose parsed quantity is
    ''' positive. Helpers without such a line are dropped, and if none remain the result is Nothing.
    ''' Non-EBT clinics pass the helpers through ApplyFoodDistributionRules first. Both dates must
    ''' be set, since their Value is read.
    ''' </summary>
    Private Function CreateFoodInstruments(StandardPackage As VendorManualFoodInstrument, Count As Integer) As List(Of FoodInstrument)
        Dim ListFoodInstrumentIssuancePreviewHelper As IList(Of FoodInstrumentIssuancePreviewHelper) = New List(Of FoodInstrumentIssuancePreviewHelper)

        For i As Integer = 0 To Count - 1
            Dim previewHelper As New FoodInstrumentIssuancePreviewHelper(m_FirstDateToSpend.Value, m_LastDateToSpend.Value, TormevoDateTime.Now, m_SelectedFictionalParticipant.FullNameToPrintOnCheck, m_SelectedFictionalParticipant.FirstNameMiddleInitial, m_SelectedFictionalParticipant.LastName)
            Dim ListFoodIssuanceAggregation As New List(Of FoodIssuanceAggregation)
            For Each Item In StandardPackage.VendorFoodInstrumentDetails
                Dim subcategory = Item.FoodInstrumentDetail.FoodSubcategory
                Dim Quantity As Decimal = 0
                If Not String.IsNullOrEmpty(Item.Quantity) Then
                    ' The same dollars-to-cents conversion as in ProcessEducationalBuy applies to
                    ' cash-value lines.
                    If Item.FoodInstrumentDetail.FoodSubcategory.IsFruitAndVegetablesCashValue Then
                        'Params changed to conversion/type safe way -- not using Decimal Culture
                        Quantity = Convert.ToDecimal(FormatNumber(Item.Quantity)) * 100   'as entered it is in dollar format as we will translate it to whole dollar amounts we will * 100 to move decimal to decimal position of 0.
                    Else
                        Quantity = CDec(Item.Quantity)
                    End If
                    If Quantity > 0 Then ListFoodIssuanceAggregation.Add(New FoodIssuanceAggregation(subcategory, Quantity))
                End If
            Next
            If ListFoodIssuanceAggregation.Count <> 0 Then
                previewHelper.CreateFoodIssuanceAggregationList(ListFoodIssuanceAggregation)
                ListFoodInstrumentIssuancePreviewHelper.Add(previewHelper)
            End If
        Next
        If ListFoodInstrumentIssuancePreviewHelper.Count <> 0 Then
            If Not m_MockParticipantClinic.IsEBTEnabled.GetValueOrDefault() Then
                Dim FoodInstruments As IList(Of FoodInstrumentIssuancePreviewHelper) = ApplyFoodDistributionRules(ListFoodInstrumentIssuancePreviewHelper)
                Return ConvertToFoodInstrumentModel(FoodInstruments, StandardPackage)
            Else
                Return ConvertToFoodInstrumentModel(ListFoodInstrumentIssuancePreviewHelper, StandardPackage)
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Assigns the list to a new FoodInstrumentsPreview and returns what its
    ''' FoodInstrumentIssuanceSummaryList property yields afterwards; any reshaping happens inside
    ''' that property.
    ''' </summary>
    Private Function ApplyFoodDistributionRules(FoodInstrumentsBeforeDistribution As IList(Of FoodInstrumentIssuancePreviewHelper)) As IList(Of FoodInstrumentIssuancePreviewHelper)
        Dim preview As New FoodInstrumentsPreview
        preview.FoodInstrumentIssuanceSummaryList = FoodInstrumentsBeforeDistribution
        Return preview.FoodInstrumentIssuanceSummaryList
    End Function

    ''' <summary>
    ''' Saves the row's comments as one new comment thread and links every instrument built from the
    ''' row to it; a failed save leaves CommentThreadID empty. Each helper becomes one unsaved
    ''' instrument for the participant's clinic, stamped with today's print date and the current
    ''' time as issue date. Only lines with positive quantity are carried over.
    ''' </summary>
    Private Function ConvertToFoodInstrumentModel(FoodInstrumentsAfterDistribution As IList(Of FoodInstrumentIssuancePreviewHelper), StandardPackage As VendorManualFoodInstrument) As List(Of FoodInstrument)
        Dim instruments As New List(Of FoodInstrument)
        Dim commentThreadID As Integer? = AddNewCommentThread(StandardPackage.Comments)

        For Each x In FoodInstrumentsAfterDistribution
            Dim Foodinstrum As New FoodInstrument()
            With Foodinstrum
                .ManualTemplateID = StandardPackage.SelectedStandardFoodPackage.ID
                .ClinicID = m_MockParticipantClinic.ID
                .MockParticipantID = m_SelectedFictionalParticipant.ID
                .PrintDate = TormevoDate.Today
                .PrintName = x.PrintName
                .FirstName = x.FirstName
                .LastName = x.LastName
                .IssuedDate = TormevoDateTime.Now
                .FirstUseDate = x.FDTU
                .LastUseDate = x.LDTU
                .CommentThreadID = commentThreadID
            End With
            For Each y In x.FoodIssuanceAggregationList
                If y.Quantity > 0 Then
                    Dim newDetail As New FoodInstrumentDetail()
                    With newDetail
                        .FoodSubcategoryID = y.FoodSubCategory.ID
                        .Quantity = y.Quantity
                    End With
                    Foodinstrum.FoodInstrumentDetails.Add(newDetail)
                End If
            Next
            instruments.Add(Foodinstrum)
        Next
        Return instruments

    End Function

    ''' <summary>
    ''' Gathers instruments from every row that has a package and a positive count, and stops with
    ''' the empty-package message if none result. The model layer then stores them and returns a
    ''' serial range. EBT clinics fetch that range in Created status and issue compliance-buy
    ''' benefits. Other clinics fetch it in Printed status, print checks and show a confirmation
    ''' popup with the range, or a popup with zeros and no participant when generation failed.
    ''' </summary>
    Private Sub PrintComplianceBuy()
        FoodInstrumentList.Clear()

        For Each StandardPackage In VendorManualFoodInstrumentsList
            If StandardPackage.SelectedStandardFoodPackage IsNot Nothing Then
                If StandardPackage.StandardFoodPackageCount > 0 Then
                    Dim ListFoodInstrument = CreateFoodInstruments(StandardPackage, StandardPackage.StandardFoodPackageCount)

                    If ListFoodInstrument IsNot Nothing AndAlso ListFoodInstrument.Count <> 0 Then
                        For Each Item In ListFoodInstrument
                            FoodInstrumentList.Add(Item)
                        Next
                    End If
                End If
            End If
        Next


        If Not FoodInstrumentList.Any Then
            ShowPackagEmptyMessage()
            Exit Sub
        End If

        If m_MockParticipantClinic.IsEBTEnabled Then
            PrintConfirmation = GenerateComplianceBuyFoodInstruments(True)
            If PrintConfirmation Then
                Dim MockFoodInstruments = GeneratedComplianceBuyFoodInstruments(True)
                Dim ServerID = If(DisconnectedParameters.Online, 1, DisconnectedParameters.DisconnectedServerID)

                m_EBTResponse = FoodInstrument.IssueEBTFoodBenefitsByMockParticipantIdentifier(ServerID, m_MockParticipantClinic.ID, SelectedFictionalParticipant.FamilyIdentifier, MockFoodInstruments, FoodInstrumentTypeEnum.ComplianceBuy)

                ShowEBTFoodIssuanceMessage(FoodInstrumentTypeEnum.ComplianceBuy)
            Else
                PostStatusMessage("Cannot Generate Food Benefits.")
            End If
        Else
            PrintConfirmation = GenerateComplianceBuyFoodInstruments(False)
            If PrintConfirmation Then
                Dim MockFoodInstruments = GeneratedComplianceBuyFoodInstruments(False)
                If MockFoodInstruments.Any Then
                    'non-ebt flow
                    Dim printProcess As New CheckProcess
                    printProcess.PrintMockParticipantFoodInstrumentsAndCashValueVouchers(MockFoodInstruments, SelectedFictionalParticipant, m_MockParticipantClinic)
                End If
            End If

            If PrintConfirmation Then
                PopupPrintConfirmationVM = New ComplianceBuyPrintConfirmation(StartingSerialNumber, EndingSerialNumber, SelectedFictionalParticipant, Me)
                PopupPrintConfirmationVM.AppPermissionCode = 20074
                PopupPrintConfirmationVM.ShowPopup = True
            Else
                PopupPrintConfirmationVM = New ComplianceBuyPrintConfirmation(0, 0, Nothing, Nothing)
                PopupPrintConfirmationVM.AppPermissionCode = 20074
                PopupPrintConfirmationVM.ShowPopup = True
            End If
        End If


    End Sub

    ''' <summary>
    ''' Returns the new thread's ID only when SaveCommentThread reports success, otherwise Nothing.
    ''' </summary>
    Private Function AddNewCommentThread(comment As String) As Integer?
        Dim commentThread As New ThreadedComments
        commentThread.CommentItems.Add(New CommentItem With {.CommentText = comment})
        Dim saveCommentThread As Boolean = commentThread.SaveCommentThread(False)
        If saveCommentThread Then
            Return commentThread.CommentThreadID
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Sends the instruments to the model layer, online or with the disconnected server ID, and
    ''' parses the returned range. A result of 1001-1005 gives start 1001 and end 1005, and a single
    ''' number without a dash sets both ends to that number. An empty result, including when there
    ''' were no instruments, returns False and leaves the previous range in place. Parse throws when
    ''' a part is not a number.
    ''' </summary>
    Private Function GenerateComplianceBuyFoodInstruments(IsEBTEnabled As Boolean) As Boolean
        Dim SerialNumer As String = String.Empty
        If FoodInstrumentList.Any Then
            If Not DisconnectedParameters.Online Then
                SerialNumer = Model.ComplianceBuy.GenerateFoodInstrumentForComplianceBuy(DisconnectedParameters.DisconnectedServerID, FoodInstrumentList.ToList(), IsEBTEnabled)
            Else
                SerialNumer = Model.ComplianceBuy.GenerateFoodInstrumentForComplianceBuy(FoodInstrumentList.ToList(), IsEBTEnabled)
            End If

        End If

        If Not String.IsNullOrEmpty(SerialNumer) Then
            Dim SerialNumbers = SerialNumer.Split("-"c)
            StartingSerialNumber = Int64.Parse(SerialNumbers.First)
            EndingSerialNumber = Int64.Parse(SerialNumbers.Last)
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' This is the default indexed property, so Me(True) reads it. It returns Nothing until both
    ''' range ends are above zero. Otherwise it loads the instruments in the range whose creation
    ''' status is Created when IsEBTEnabled is True, or Printed when it is False.
    ''' </summary>
    Default Public ReadOnly Property GeneratedComplianceBuyFoodInstruments(IsEBTEnabled As Boolean) As List(Of FoodInstrument)
        Get
            If StartingSerialNumber > 0 AndAlso EndingSerialNumber > 0 Then
                If IsEBTEnabled Then
                    Return FoodIssuance.GetFoodInstrumentsBySerialNumberRangeandFICreationStatus(StartingSerialNumber, EndingSerialNumber, FoodInstrumentCreationStatus.Created, True)
                Else
                    Return FoodIssuance.GetFoodInstrumentsBySerialNumberRangeandFICreationStatus(StartingSerialNumber, EndingSerialNumber, FoodInstrumentCreationStatus.Printed, True)
                End If
            End If
            Return Nothing
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Informational message shown when no row produced an instrument; both print paths stop after
    ''' it.
    ''' </summary>
    Private Sub ShowPackagEmptyMessage()
        ShowMessageBox(StringTable.Food.FoodInstrument.PromptMessages.EmptyPackageInfo, "Empty Package Info", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
    End Sub
    ''' <summary>
    ''' Stores the row until the OkCancel box closes; OnMessageBoxClosed reads it back.
    ''' </summary>
    Private Sub RemovePackage(Value As Object)
        m_FoodPackageTobeDeleted = Value
        ShowMessageBox(StringTable.Food.FoodInstrument.PromptMessages.FoodPackageRemoveMessage, "Remove Food Package", MessageBoxButton.OkCancel, MessageBoxImage.Question, AddressOf OnMessageBoxClosed, False)
    End Sub
    ''' <summary>
    ''' No prompt appears when the detail list is empty, but the pending line is still stored.
    ''' </summary>
    Private Sub RemoveFoodInstrumentDetail(Value As Object)
        m_FoodInstrumentDetailTobeDeleted = Value
        If FoodInstrumentDetailList.Any Then
            ShowMessageBox(StringTable.Food.FoodInstrument.PromptMessages.FoodInstrumentDetailRemoveMessage, "Remove Food Instrument Detail", MessageBoxButton.OkCancel, MessageBoxImage.Question, AddressOf OnMessageBoxClosedFoodInstrumentDetail, False)
        End If
    End Sub
    ''' <summary>
    ''' Also receives the close of the no-ID-card message from OnIssueNewCardSave, when normally no
    ''' package is pending. Only Ok removes the pending row, and the reference is cleared on any
    ''' result. Removing the last row also empties the detail list.
    ''' </summary>
    Private Sub OnMessageBoxClosed(e As MessageBoxButtonPressedEventArgs)
        Select Case e.Result
            Case MessageBoxResult.Ok
                If m_FoodPackageTobeDeleted IsNot Nothing Then
                    Dim packageToRemove = CType(m_FoodPackageTobeDeleted, VendorManualFoodInstrument)
                    VendorManualFoodInstrumentsList.Remove(packageToRemove)
                    If Not VendorManualFoodInstrumentsList.Any Then
                        FoodInstrumentDetailList.Clear()
                    End If
                    RaisePropertyChanged("IsPrintVisible")
                End If
        End Select
        m_FoodPackageTobeDeleted = Nothing
    End Sub

    ''' <summary>
    ''' The line is removed from both the detail list and the selected row's collection, keeping
    ''' them in step whether or not they are the same collection. The milk totals are then
    ''' recomputed without it.
    ''' </summary>
    Private Sub OnMessageBoxClosedFoodInstrumentDetail(e As MessageBoxButtonPressedEventArgs)
        Select Case e.Result
            Case MessageBoxResult.Ok
                If m_FoodInstrumentDetailTobeDeleted IsNot Nothing AndAlso FoodInstrumentDetailList.Any Then
                    Dim detailToRemove = CType(m_FoodInstrumentDetailTobeDeleted, VendorFoodInstrumentDetail)
                    FoodInstrumentDetailList.Remove(detailToRemove)
                    SelectedVendorManualFoodInstruemnt.VendorFoodInstrumentDetails.Remove(detailToRemove)
                    RaisePropertyChanged("IsPrintVisible")
                    CalculateMilkSubstitution()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' After a print, DoneConfirmation is called directly with a synthetic Yes; otherwise the user
    ''' is asked first.
    ''' </summary>
    Private Sub OnDoneCommand(value As Object)
        If m_Printed Then
            DoneConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.Yes))
        Else
            ShowMessageBox(StringTable.Food.FoodInstrument.PromptMessages.ConfirmCancelWithoutPrinting, "Confirm Cancel", MessageBoxButton.YesNo, MessageBoxImage.Exclamation, AddressOf DoneConfirmation, False)

        End If
    End Sub

    ''' <summary>
    ''' Public because the message box calls it back with the user's answer; only Yes navigates
    ''' back.
    ''' </summary>
    Public Sub DoneConfirmation(Param As MessageBoxButtonPressedEventArgs)
        If Param.Result = MessageBoxResult.Yes Then
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
        End If
    End Sub
#End Region


    ''' <summary>
    ''' Each row's errors are cleared and rebuilt before the page fields are checked. Validate runs
    ''' for a page field only when HasBeenValidated reports that the field has not yet been checked.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()

        For Each vendorFoodInstrument In VendorManualFoodInstrumentsList
            vendorFoodInstrument.ClearAllValidationErrors()
            vendorFoodInstrument.CheckPreSaveValidation()
        Next

        If Not HasBeenValidated("LastDateToSpend") Then
            Validate("LastDateToSpend")
        End If
        If Not HasBeenValidated("FirstDateToSpend") Then
            Validate("FirstDateToSpend")
        End If
        If Not HasBeenValidated("SelectedFictionalParticipant") Then
            Validate("SelectedFictionalParticipant")
        End If

    End Sub

#Region "Command"
    ''' <summary>
    ''' The package commands are gated on PageIsReadOnly, while printing is gated on its own
    ''' permission code through SecurityManager.
    ''' </summary>
    Public ReadOnly Property AddPackageCommand As ICommand
        Get
            Return New RelayCommand(AddressOf AddPackage, Function() Not PageIsReadOnly)
        End Get
    End Property
    Public ReadOnly Property PrintCommand As ICommand
        Get
            Return New RelayCommand(AddressOf PrintFoodInstruments, Function() Not SecurityManager.IsReadOnly(20074, False))
        End Get
    End Property
    Public ReadOnly Property RemovePackageCommand As ICommand
        Get
            Return New RelayCommand(AddressOf RemovePackage, Function() Not PageIsReadOnly)
        End Get
    End Property
    Public ReadOnly Property RemoveFoodInstrumentDetailCommand As ICommand
        Get
            Return New RelayCommand(AddressOf RemoveFoodInstrumentDetail, Function() Not PageIsReadOnly)
        End Get
    End Property
    ''' <summary>
    ''' Done and Cancel carry no can-execute test; their handlers decide whether to prompt before
    ''' navigating back.
    ''' </summary>
    Public ReadOnly Property DoneCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnDoneCommand)
        End Get

    End Property

    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
#End Region
End Class
