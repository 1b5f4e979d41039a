Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Linq
Imports System.Windows.Input


Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Framework.ExceptionManagement
Imports Tormevo.Framework.ExceptionManagement.PublicExceptions
Imports Tormevo.Framework
Imports Tormevo.Logging
Imports Tormevo.Model

Imports Microsoft.Practices.Composite.Presentation.Commands
Imports Microsoft.Practices.Composite.Presentation.Events


''' <summary>
''' View model for a woman's height and weight contact. It either edits today's stored contact
''' or starts a new one. Height and weight are exposed as separate unit fields that are rebuilt
''' into Length and Weight objects on each change.
''' </summary>
Public Class WomanAnthropometricContactVM
    Inherits ViewModelBase


#Region " Member Variables "

    Private m_ID As Integer
    Private m_ContactStaff As String
    Private m_ContactDate As DateTime
    Private m_MeasurementDate As DateTime
    Private m_WomanAnthropometricContact As WomanAnthropometricContact
    Private m_Application As Model.Application
    Private m_Woman As Woman
    ''' <summary>
    ''' Collection of VM objects of history items that appear in the datagrid
    ''' </summary>
    Private m_WomanAnthropometricHistory As ObservableCollection(Of WomanAnthropometricContactHistoryItemVM)

    ''' <summary>
    ''' Collection of history items that appear in the datagrid
    ''' </summary>
    Private m_WomanAnthropometricHistoryList As List(Of WomanAnthropometricContactHistoryItem)
    Private m_Comments As String
    ''' <summary>
    ''' True while the working contact carries the ID of a stored contact, so saving updates
    ''' that contact; False means a new contact.
    ''' </summary>
    Private m_UpdateContact As Boolean

    Private m_ScanningDialogsVM As ScanningDialogsControlVM = New ScanningDialogsControlVM()


    Private m_ReferralSource As Lookup.LengthWeightReferralSource
    Private m_DeferredHeightWeightReason As Lookup.HeightWeightDeferredReason


    ''' <summary>
    ''' Readonly collection containing the standard milimeter fractions available to users.
    ''' </summary>
    Shared m_AvailableHeightFractionStdValues As New List(Of CustomValueCollectionItem)

    Private m_HeightFractionStdValue As CustomValueCollectionItem

    ''' <summary>
    ''' Shared by every instance of this view model.
    ''' </summary>
    Private Shared m_ActiveAppUsersForCurrentClinic As IList(Of AppUser)
    Private m_IsCollectedByEnabled As Boolean

#End Region

#Region " Constructor "

    ''' <summary>
    ''' The measurements of the woman open in Participant Services (her current application), with
    ''' her stored history in the grid.
    ''' </summary>
    Public Sub New()
        Me.New(ParticipantServicesNavigationManager.Current.CurrentApplication, New List(Of WomanAnthropometricContactHistoryItem))
        RefreshHistory()
    End Sub

    ''' <summary>
    ''' HistoryList is the woman's stored measurement history. It drives the duplicate-date
    ''' check, today's-contact lookup and the same-day deferral check.
    ''' </summary>
    Public Sub New(applicationObj As Model.Application, HistoryList As List(Of WomanAnthropometricContactHistoryItem))

        m_Application = applicationObj
        m_Woman = applicationObj.Individual
        m_UpdateContact = False
        m_WomanAnthropometricContact = New WomanAnthropometricContact(m_Woman.ID)

        ' update history list
        WomanAnthropometricHistoryList = HistoryList

        If m_Application.AnthropometricContact IsNot Nothing Then

            Dim _contact As WomanAnthropometricContact

            _contact = CType(m_Application.AnthropometricContact, WomanAnthropometricContact)

            ' DateDiff in days is below 1 when the date is today or later. The stored contact
            ' is edited in place only if it was measured or contacted today and is not locked
            ' after certification. A contact from yesterday gives a difference of 1 and leaves
            ' the new, empty contact for this woman.
            If (DateDiff(DateInterval.Day, _contact.MeasurementDate, TormevoDate.Today.Date) < 1 OrElse DateDiff(DateInterval.Day, _contact.ContactDate, TormevoDate.Today.Date) < 1) AndAlso Not _contact.IsLockedAfterCertification Then

                m_UpdateContact = True
                m_WomanAnthropometricContact.ID = _contact.ID
                m_WomanAnthropometricContact.ContactDate = _contact.ContactDate
                m_WomanAnthropometricContact.MeasurementDate = _contact.MeasurementDate
                m_WomanAnthropometricContact.Height = _contact.Height
                m_WomanAnthropometricContact.Weight = _contact.Weight
                m_WomanAnthropometricContact.ReferralSource = _contact.ReferralSource
                m_WomanAnthropometricContact.ContactStaffAppUser = _contact.ContactStaffAppUser
                m_WomanAnthropometricContact.CommentThreadID = _contact.CommentThreadID
                m_WomanAnthropometricContact.MeasurementCollectedByAppUser = _contact.MeasurementCollectedByAppUser

                ' The stored contact's scanned documents are added to the working contact, so
                ' scanning and saving act on the working contact.
                For Each scannedDoc In _contact.ScannedDocuments
                    m_WomanAnthropometricContact.AddScannedDocument(scannedDoc)
                Next
                m_WomanAnthropometricContact.CreatedDate = _contact.CreatedDate
                m_WomanAnthropometricContact.CreatedByUser = _contact.CreatedByAppUser
                m_WomanAnthropometricContact.CreatedByAppUserID = _contact.CreatedByAppUserID
                m_WomanAnthropometricContact.LastModifiedByAppUser = _contact.LastModifiedByAppUser
                m_WomanAnthropometricContact.LastModifiedByAppUserID = _contact.LastModifiedByAppUserID
                m_WomanAnthropometricContact.LastModifiedDate = _contact.LastModifiedDate
                m_WomanAnthropometricContact.lkHeightWeightDeferredReasonID = _contact.lkHeightWeightDeferredReasonID
                m_DeferredHeightWeightReason = _contact.HeightWeightDeferredReason

                RaisePropertyChanged("WomanAnthropometricContact")

            End If

        Else

            m_UpdateContact = False

        End If


        ' A new contact enables collected-by. For an edited contact, collected-by is enabled
        ' when a collector is set or when neither field is set. The referral dropdown is
        ' enabled only when a referral source is set; otherwise both keep their default False.
        If m_UpdateContact = False Then

            'set default true for woman
            IsCollectedByEnabled = True
            RaisePropertyChanged("WomanAnthropometricContact")

        Else
            If m_WomanAnthropometricContact.MeasurementCollectedByAppUserID.HasValue = False AndAlso m_WomanAnthropometricContact.LengthWeightReferralSourceID.HasValue = False Then
                ' first time collected by dropdown is selected
                IsCollectedByEnabled = True
            End If


            If m_WomanAnthropometricContact.MeasurementCollectedByAppUserID.HasValue = True Then
                ' Collected by dropdown is selected
                IsCollectedByEnabled = True
            End If

            If m_WomanAnthropometricContact.LengthWeightReferralSourceID.HasValue = True Then
                ' Referral Source Dropdown is selected
                IsReferalSourceEnabled = True
            End If

        End If

        ' turn on error checking
        ListenforErrorChanges = True

        ' subscribe to the MeasurementStandard change event
        EventAggregatorservice.EventService.GetEvent(Of IsMeasurementStandardChangeEvent).Subscribe(AddressOf OnMeasurementStandardChangeEvent, ThreadOption.UIThread)

        ' The page starts clean; later edits through the setters mark it dirty.
        PageIsDirty = False

        ListenforErrorChanges = True
        HelpLink = Help.Lab
    End Sub

    ''' <summary>
    ''' Revalidates in the new unit so range messages show that unit's limits. Zero values are
    ''' skipped so a unit switch does not raise required-value errors on blank fields.
    ''' </summary>
    Private Sub OnMeasurementStandardChangeEvent(ByVal IsStandard As Boolean)

        RaisePropertyChanged("IsMeasurementStandard")

        If (Not Me.Height Is Nothing) AndAlso (Me.Height.TotalCentimeters > 0) Then
            Me.Validate("HeightSmallValue")
        End If

        If (Not Me.Weight Is Nothing) AndAlso (Me.Weight.TotalWeightInGrams > 0) Then
            Me.Validate("WeightLargeValue")
        End If

    End Sub

#End Region

#Region " Properties "


    Private ReadOnly Property Woman() As Woman
        Get
            If m_Woman Is Nothing Then
                m_Woman = Tormevo.Model.Cache.Retrieve(Of Woman)(m_Woman.ID)
            End If
            Return m_Woman
        End Get

    End Property

    ''' <summary>
    ''' Every read reloads the application from the cache by individual ID and stores it back,
    ''' so later uses of m_Application see the reloaded object.
    ''' </summary>
    Private ReadOnly Property Application() As Tormevo.Model.Application
        Get
            If m_Application IsNot Nothing Then
                m_Application = Tormevo.Model.Cache.Retrieve(Of Tormevo.Model.Application)(m_Application.IndividualID)
            End If
            Return m_Application
        End Get
    End Property

    ''' <summary>
    '''     The woman's anthropometric contact behind this VM
    ''' </summary>
    Public ReadOnly Property WomanAnthropometricContactObj() As WomanAnthropometricContact
        Get
            Return m_WomanAnthropometricContact
        End Get
    End Property

    ''' <summary>
    ''' Property for history items displayed in the datagrid
    ''' </summary>
    Public Property WomanAnthropometricHistory() As ObservableCollection(Of WomanAnthropometricContactHistoryItemVM)
        Get
            Return m_WomanAnthropometricHistory
        End Get
        Set(ByVal value As ObservableCollection(Of WomanAnthropometricContactHistoryItemVM))
            m_WomanAnthropometricHistory = value
        End Set
    End Property

    ''' <summary>
    ''' Copy AnthropometricContactHistoryList from Application into this class
    ''' </summary>
    Public Property WomanAnthropometricHistoryList() As List(Of WomanAnthropometricContactHistoryItem)
        Get
            Return m_WomanAnthropometricHistoryList
        End Get
        Set(ByVal value As List(Of WomanAnthropometricContactHistoryItem))
            m_WomanAnthropometricHistoryList = value
        End Set
    End Property

    Private m_WICClinicReferralSourceName As String
    Public ReadOnly Property WICClinicReferralSourceName() As String
        Get
            ' A Nothing string equals String.Empty in Visual Basic, so the first read runs the
            ' lookup. If no WIC clinic source exists, the result stays Nothing and the lookup
            ' repeats on every read.
            If m_WICClinicReferralSourceName = String.Empty Then

                m_WICClinicReferralSourceName = Tormevo.Model.Configuration.Current.LengthWeightReferralSources.Where(Function(_Item) _Item.IsWICClinic = True).Select(Function(_Item) _Item.Name).FirstOrDefault()

            End If
            Return m_WICClinicReferralSourceName
        End Get
    End Property

    Private m_IsReferalSourceEnabled As Boolean

    ''' <summary>
    ''' True if the Referral Source dropdown is enabled
    ''' </summary>
    Public Property IsReferalSourceEnabled() As Boolean
        Get
            Return m_IsReferalSourceEnabled
        End Get
        Set(ByVal value As Boolean)
            m_IsReferalSourceEnabled = value

            RaisePropertyChanged("IsReferalSourceEnabled")
        End Set
    End Property

    ''' <summary>
    ''' Length and weight Referral source used for original WIC Measurements
    ''' </summary>
    Public Property ReferralSource() As Lookup.LengthWeightReferralSource
        Get
            Dim _referralSource As Lookup.LengthWeightReferralSource
            If m_WomanAnthropometricContact.ReferralSource IsNot Nothing Then
                _referralSource = m_WomanAnthropometricContact.ReferralSource
                Return _referralSource
            End If

            Return Nothing
        End Get
        Set(ByVal value As Lookup.LengthWeightReferralSource)

            ' Only a non-null source is stored. Assigning Nothing leaves the contact's current
            ' referral source as it is and only enables the collector dropdown.
            If value IsNot Nothing Then

                m_ReferralSource = value
                m_WomanAnthropometricContact.ReferralSource = value

                'referral source other than WIC, set to blank and uneditable
                If Not value.LengthWeightReferralSourceModel.IsWICClinic Then
                    ' Setting the collector to Nothing runs its setter, which enables the
                    ' referral source dropdown again.
                    MeasurmentsCapturedBy = Nothing
                    IsCollectedByEnabled = False
                Else
                    'If WIC, disable Referral Source selection
                    IsReferalSourceEnabled = False
                    'If WIC, allow selection of Clinic
                    IsCollectedByEnabled = True
                End If

            Else
                IsCollectedByEnabled = True
            End If

            PageIsDirty = True
            RaisePropertyChanged("ReferralSource")

        End Set
    End Property

    ''' <summary>
    ''' True if this woman is NOT pregnant.
    ''' </summary>
    ''' <value>Returns true only if the woman's WicCategory is not Pregnant</value>
    Public ReadOnly Property IsNotPregnant() As Boolean
        Get
            'fixed checking of the pregnant woman

            If (Woman.WicCategory = Model.WicCategory.Pregnant) Then
                Return False
            Else

                Return True
            End If

        End Get
    End Property

    ''' <summary>
    ''' The calculated BMI, if height and weight are available.
    ''' </summary>
    Public ReadOnly Property BMI() As Decimal?
        Get
            'changed to advance safely past nulls when ReadOnly
            If Not IsNothing(Me.m_WomanAnthropometricContact.Height) And Not IsNothing(Me.m_WomanAnthropometricContact.Weight) Then

                Dim _bmi As Decimal = Model.AnthropometricContact.GetBMI(Me.m_WomanAnthropometricContact.Height, Me.m_WomanAnthropometricContact.Weight, Me.IsMeasurementStandard)
                ' A non-positive result from GetBMI shows as blank.
                If _bmi > 0 Then
                    Return _bmi
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' A flag that indicates whether or not to display the values in the user interface in standard measurements or metric.
    ''' </summary>
    Public Overrides Property IsMeasurementStandard() As Boolean
        Get
            Return MyBase.IsMeasurementStandard
        End Get
        Set(ByVal value As Boolean)

            ' Errors are cleared before revalidating so messages formatted in the old unit go
            ' away, and only valid values are revalidated. Every unit-dependent field is
            ' raised because its getter returns a different number in the other unit.
            MyBase.IsMeasurementStandard = value

            'bmi is a calculated field and will update automagically (hopefully)

            If (Not Me.Height Is Nothing) AndAlso (Me.Height.IsValid) Then
                ClearValidationErrors("HeightSmallValue")
                Me.Validate("HeightSmallValue")
            End If


            If (Not Me.Weight Is Nothing) AndAlso (Me.Weight.IsValid) Then
                ClearValidationErrors("WeightLargeValue")
                Me.Validate("WeightLargeValue")
            End If


            RaisePropertyChanged("HeightFractionStdValue", "HeightSmallValue", "WeightFractionStdValue", "WeightSmallValue", "WeightLargeValue")

        End Set
    End Property

#Region " Exposed Properties Of The Height Object "

    ''' <summary>
    ''' Height as a Length Object
    ''' </summary>
    Public Property Height() As Length

        Get
            Return m_WomanAnthropometricContact.Height
        End Get

        Set(ByVal value As Length)
            ' Every height check reports under the HeightSmallValue key, whichever height
            ' field changed.
            m_WomanAnthropometricContact.Height = value

            Me.Validate("HeightSmallValue")

        End Set

    End Property

    ''' <summary>
    ''' The small value (in/cm) for the height measurement.  Derived from <see cref="Me.Height"/>.
    ''' </summary>
    Public Property HeightSmallValue() As Decimal?
        Get

            If (Not Me.Height Is Nothing) AndAlso (Me.Height.Length > 0) Then

                If (Me.IsMeasurementStandard) Then
                    If (Me.Height.TotalInches = 0) Then
                        Return Nothing
                    Else
                        Return Me.Height.TotalInches
                    End If

                Else
                    ' Both units treat a zero total in inches as blank.
                    If (Me.Height.TotalInches = 0) Then
                        Return Nothing
                    End If
                    Return Me.Height.TotalCentimeters
                End If
            Else
                Return Nothing
            End If

        End Get
        Set(ByVal value As Decimal?)

            If value.HasValue Then

                If (Me.IsMeasurementStandard) Then
                    ' Standard height is built with zero in the first slot and the whole entry
                    ' as inches. The selected fraction is added, or 0 when none is selected.
                    Me.Height = New Length(MeasurementType.Standard, 0, value.Value, If(Me.HeightFractionStdValue Is Nothing, 0, CDec(Me.HeightFractionStdValue.Value)))

                Else
                    ' Metric height is kept to one decimal with banker's rounding, the default
                    ' for Decimal: 162.25 becomes 162.2 and 162.35 becomes 162.4.
                    Me.Height = New Length(MeasurementType.Metric, Math.Round(value.Value, 1))
                End If

            Else
                Me.Height = Nothing
            End If

            PageIsDirty = True

        End Set
    End Property

    ''' <summary>
    ''' The Height standard value in fractions of an inch.  Derived from <see cref="Me.Height"/>, and limited to 16 options.  
    ''' </summary>
    Public Property HeightFractionStdValue() As CustomValueCollectionItem

        Get

            ' The selection is cached once found and stays until the setter resets it. In
            ' metric mode it stays Nothing.
            If (m_HeightFractionStdValue Is Nothing) Then
                If (Not Me.Height Is Nothing) Then
                    If (Me.IsMeasurementStandard) Then
                        If (Me.Height.InchFractions.Key Is Nothing) Then
                            m_HeightFractionStdValue = Nothing
                        End If
                        m_HeightFractionStdValue = AvailableHeightFractionStdValues.Where(Function(item As CustomValueCollectionItem) item.Value.Equals(Me.Height.InchFractions.Key)).FirstOrDefault()
                    End If
                Else
                    Me.m_HeightFractionStdValue = Nothing
                End If
            End If
            Return m_HeightFractionStdValue
        End Get

        Set(ByVal value As CustomValueCollectionItem)

            If (Not value Is Nothing) Then
                If (Me.HeightSmallValue.HasValue) Then

                    If (Me.IsMeasurementStandard) Then

                        Me.Height = New Length(MeasurementType.Standard, 0, If(Me.HeightSmallValue Is Nothing, 0, Me.HeightSmallValue.Value), CType(value.Value, Decimal))

                    End If

                End If

                ' Picking the zero fraction with no inches entered clears the height.
                If (CType(value.Value, Decimal) = 0) AndAlso (Not Me.HeightSmallValue.HasValue) Then
                    Me.Height = Nothing
                End If

            Else
                If (Me.HeightSmallValue.HasValue) Then
                    If (Me.IsMeasurementStandard) Then
                        Me.Height = New Length(MeasurementType.Standard, 0, If(Me.HeightSmallValue Is Nothing, 0, Me.HeightSmallValue.Value))
                    End If
                Else
                    Me.Height = Nothing
                End If
            End If

            ' The fraction is re-read from the Height just built, so the selection always
            ' matches a fraction that Length reports. The lookup uses Equals, so list values
            ' must be of the same type as InchFractions.Key.
            If (Not Me.Height Is Nothing) Then
                If (Me.IsMeasurementStandard) Then
                    If (Me.Height.InchFractions.Key Is Nothing) Then
                        m_HeightFractionStdValue = Nothing
                    End If
                    m_HeightFractionStdValue = AvailableHeightFractionStdValues.Where(Function(item As CustomValueCollectionItem) item.Value.Equals(Me.Height.InchFractions.Key)).FirstOrDefault()
                End If

            Else
                m_HeightFractionStdValue = Nothing
            End If

            PageIsDirty = True
        End Set

    End Property

    ''' <summary>
    ''' Built once and shared by all instances. IDs and display order run 1, 2, 3 and so on, in
    ''' the order of Length.AvailableFractionLengthStdValues. Value holds the dictionary key
    ''' that is matched against InchFractions.Key.
    ''' </summary>
    Public Shared ReadOnly Property AvailableHeightFractionStdValues() As List(Of CustomValueCollectionItem)
        Get
            Dim _id As Integer

            If (m_AvailableHeightFractionStdValues.Count = 0) Then

                _id = 0

                For Each _item As DictionaryEntry In Tormevo.Model.Length.AvailableFractionLengthStdValues
                    _id += 1

                    m_AvailableHeightFractionStdValues.Add(New CustomValueCollectionItem(New Tormevo.Model.Lookup.CustomValueCollectionItem() With {
                       .ID = _id,
                       .Value = _item.Key,
                       .Name = CType(_item.Value, String),
                       .DisplayOrder = _id,
                       .IsActive = True
                    }))
                Next

            End If
            Return m_AvailableHeightFractionStdValues
        End Get

    End Property

#End Region 'End Height Object


#Region " Exposed Properties Of The Weight Object "


    Public Property Weight() As Weight

        Get
            Return m_WomanAnthropometricContact.Weight
        End Get

        Set(ByVal value As Weight)
            m_WomanAnthropometricContact.Weight = value

            ' Every weight check reports under the WeightLargeValue key, so the
            ' pounds/kilograms field carries all weight errors.
            Me.Validate("WeightLargeValue")

        End Set

    End Property

    ''' <summary>
    ''' The small value (oz/g) for the weight measurement.  Derived from <see cref="Me.Weight"/>.
    ''' </summary>
    Public Property WeightSmallValue() As Integer?

        Get

            If (Not Me.Weight Is Nothing) AndAlso (Me.Weight.TotalWeightInGrams > 0) Then

                If (IsMeasurementStandard) Then
                    If (Me.Weight.Ounces = 0) Then
                        Return Nothing
                    Else
                        Return Me.Weight.Ounces
                    End If

                Else
                    If (Me.Weight.Grams = 0) Then
                        Return Nothing
                    Else
                        Return Me.Weight.Grams
                    End If

                End If

            Else
                Return Nothing
            End If


        End Get
        Set(ByVal value As Integer?)


            If value.HasValue Then

                If (IsMeasurementStandard) Then
                    Me.Weight = New Weight(MeasurementType.Standard, If(Me.WeightLargeValue Is Nothing, 0, Me.WeightLargeValue.Value), CDec(value.Value), CDec(Me.WeightFractionStdValue.Value.Key))
                Else
                    Me.Weight = New Weight(MeasurementType.Metric, If(Me.WeightLargeValue Is Nothing, 0, Me.WeightLargeValue.Value), value.Value)
                End If
            Else

                ' Clearing the small value keeps a positive large value as a whole weight.
                ' With no large value the weight becomes Nothing.
                If (Me.WeightLargeValue.HasValue AndAlso (Me.WeightLargeValue.Value > 0)) Then
                    If (IsMeasurementStandard) Then
                        Me.Weight = New Weight(MeasurementType.Standard, Me.WeightLargeValue.Value, Decimal.Zero, CDec(Me.WeightFractionStdValue.Value.Key))
                    Else
                        Me.Weight = New Weight(MeasurementType.Metric, Me.WeightLargeValue.Value, 0)
                    End If
                Else
                    Me.Weight = Nothing
                End If

            End If

            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' The large value (lb/kg) for the weight measurement.  Derived from <see cref="Me.Weight"/>.
    ''' </summary>
    Public Property WeightLargeValue() As Integer?

        Get

            If (Not Me.Weight Is Nothing) AndAlso (Me.Weight.TotalWeightInGrams > 0) Then

                If (IsMeasurementStandard) Then
                    If (Me.Weight.Pounds = 0) Then
                        Return Nothing
                    Else
                        Return Me.Weight.Pounds
                    End If

                Else
                    If (Me.Weight.Kilograms = 0) Then
                        Return Nothing
                    Else
                        Return Me.Weight.Kilograms
                    End If

                End If

            Else
                Return Nothing
            End If

        End Get

        Set(ByVal value As Integer?)


            If (value.HasValue) Then

                If (IsMeasurementStandard) Then
                    ' The other parts are read from the current Weight before it is replaced,
                    ' so changing one field keeps the rest. For example, 150 lb 4 oz with 151
                    ' typed becomes 151 lb 4 oz with the same fraction.
                    Me.Weight = New Weight(MeasurementType.Standard, value.Value, CDec(If(Me.WeightSmallValue Is Nothing, 0, Me.WeightSmallValue.Value)), CDec(Me.WeightFractionStdValue.Value.Key))
                Else
                    Me.Weight = New Weight(MeasurementType.Metric, value.Value, If(Me.WeightSmallValue Is Nothing, 0, Me.WeightSmallValue.Value))

                End If

            Else

                ' Clearing the large value keeps a positive small value. With neither value
                ' the weight becomes Nothing.
                If Me.WeightSmallValue.HasValue AndAlso Me.WeightSmallValue.Value > 0 Then
                    If (IsMeasurementStandard) Then
                        Me.Weight = New Weight(MeasurementType.Standard, 0, CDec(Me.WeightSmallValue.Value), CDec(Me.WeightFractionStdValue.Value.Key))
                    Else
                        Me.Weight = New Weight(MeasurementType.Metric, CDec(Me.WeightSmallValue.Value))
                    End If
                Else
                    Me.Weight = Nothing
                End If

            End If

            PageIsDirty = True

        End Set

    End Property

    ''' <summary>
    ''' The Weight standard value in fractions of an ounce.  Derived from <see cref="Me.Weight"/>, and limited to 16 options.
    ''' </summary>
    Public Property WeightFractionStdValue() As DictionaryEntry?
        Get

            ' Outside standard units, or with no weight, the zero-fraction entry is returned,
            ' so the ounce-fraction picker shows zero rather than blank.
            If (Not Me.Weight Is Nothing) AndAlso (Me.Weight.TotalWeightInGrams > 0) Then

                If (IsMeasurementStandard) Then

                    Return Me.Weight.OunceFractions


                End If

            End If
            Return Tormevo.Model.Weight.AvailableFractionWeightStdValues.Where(Function(_Item As DictionaryEntry) CInt(_Item.Key) = 0).FirstOrDefault()

        End Get
        Set(ByVal value As DictionaryEntry?)

            ' A fraction rebuilds the weight only in standard units and only when pounds or
            ' ounces are entered. Both sides of Or are evaluated.
            If ((value.Value.Key IsNot Nothing) AndAlso (Me.WeightLargeValue.HasValue Or Me.WeightSmallValue.HasValue)) Then

                If (Me.IsMeasurementStandard) Then
                    Me.Weight = New Weight(MeasurementType.Standard, If(Me.WeightLargeValue Is Nothing, 0, Me.WeightLargeValue.Value), CDec(If(Me.WeightSmallValue Is Nothing, 0, Me.WeightSmallValue.Value)), CDec(value.Value.Key))
                End If

            End If

            ' Picking the zero fraction with no pounds or ounces entered clears the weight.
            If (CDec(value.Value.Key) = 0) AndAlso (Not Me.WeightLargeValue.HasValue) AndAlso (Not Me.WeightSmallValue.HasValue) Then
                Me.Weight = Nothing
            End If

            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' All the possible values of WeightFractionStdValue.
    ''' </summary>
    Public ReadOnly Property AvailableWeightFractionStdValues() As List(Of DictionaryEntry)
        Get
            Return Tormevo.Model.Weight.AvailableFractionWeightStdValues
        End Get
    End Property

#End Region


#Region " Common Properties "


    ''' <summary>
    ''' The Id of the primary comment thread associated with this contact, if one exists.
    ''' </summary>
    Public Property CommentThreadID() As Integer?
        Get

            If (m_WomanAnthropometricContact.CommentThreadID IsNot Nothing) Then

                Return m_WomanAnthropometricContact.CommentThreadID.Value

            End If
            Return Nothing
        End Get
        Set(ByVal value As Integer?)

            m_WomanAnthropometricContact.CommentThreadID = value
            PageIsDirty = True
            RaisePropertyChanged("CommentThreadID")
        End Set
    End Property


    Public Property ContactStaff() As String
        Get

            ' A read fills in the logged-in user when none is set, so even reading changes the
            ' contact.
            If (m_WomanAnthropometricContact.ContactStaffAppUser Is Nothing) Then
                m_WomanAnthropometricContact.ContactStaffAppUser = AppUser.LoggedInUser()
            End If
            Return m_WomanAnthropometricContact.ContactStaffAppUser.UserName

        End Get
        Set(ByVal value As String)
            PageIsDirty = True
            ' The assigned text is not used; the staff is always set to the logged-in user.
            m_WomanAnthropometricContact.ContactStaffAppUser = AppUser.LoggedInUser()
            RaisePropertyChanged("ContactStaff")

        End Set
    End Property


    '********* Validation and controles cleared for Date Field in Anthropometric contact ***********************
    ''' <summary>
    ''' The date on which the woman was weighed
    ''' </summary>
    Public Property ContactDate() As DateTime
        Get
            Return m_WomanAnthropometricContact.ContactDate
        End Get
        Set(ByVal value As DateTime)

            ' The date is stored even when it fails validation; the errors mark it instead.
            Dim _errorMessage As String = String.Empty
            m_WomanAnthropometricContact.ContactDate = value

            ClearValidationErrors("ContactDate")

            'clear current errors
            ClearValidationErrors("InvalidContactDate")

            If (Not Validations.ValidateDate(value, _errorMessage)) Then
                'Use erratum to indicate hard error
                AddValidationError("ContactDate", _errorMessage, MessageType.Erratum)
            End If

            ' DateDiff is negative for a date after today. Tomorrow gives -1 and is rejected
            ' as a hard error.
            Dim iDateDifference As Long = DateDiff("d", value, TormevoDate.Today.Date)
            If iDateDifference < 0 Then
                AddValidationError("ContactDate", StringTable.AnthropometricContact.ValidationErrorMessages.InvalidDate, MessageType.Erratum)
            End If

            RaisePropertyChanged("ContactDate")
        End Set
    End Property

    ''' <summary>
    ''' Date the measurement was taken.
    ''' </summary>
    Public Property MeasurementDate() As DateTime?
        Get
            ' An unset DateTime equals Nothing, its default value, and is shown as a null
            ' date.
            If m_WomanAnthropometricContact.MeasurementDate = Nothing Then
                Return Nothing
            Else
                Return m_WomanAnthropometricContact.MeasurementDate
            End If

        End Get
        Set(ByVal value As DateTime?)

            Me.ClearValidationErrors("ContactDate")
            Me.ClearValidationErrors("MeasurementDate")

            If (value IsNot Nothing) Then

                Dim _errorMessage As String = String.Empty
                ' Turns False at the first hard error, and the later checks and mode changes
                ' are skipped after that.
                Dim _isAddingHistory As Boolean = True
                m_WomanAnthropometricContact.MeasurementDate = value.Value
                'validate single date
                If (Not Validations.ValidateDate(value.Value, _errorMessage)) Then
                    'Use erratum to indicate hard error
                    AddValidationError("MeasurementDate", _errorMessage, MessageType.Erratum)
                    _isAddingHistory = False

                End If

                Dim iDateDifference As Long = DateDiff("d", value, TormevoDate.Today.Date)

                If iDateDifference < 0 Then
                    AddValidationError("MeasurementDate", StringTable.AnthropometricContact.ValidationErrorMessages.InvalidDate, MessageType.Erratum)
                    _isAddingHistory = False
                Else

                    If WomanAnthropometricHistoryList IsNot Nothing AndAlso WomanAnthropometricHistoryList.Count > 0 Then

                        ' Only a history entry on the same date that is not today counts as a
                        ' duplicate; today's entry is updated below instead. The comparison is
                        ' exact, so a time of day on either side prevents a match.
                        Dim itemFromHistoryList As WomanAnthropometricContactHistoryItem = WomanAnthropometricHistoryList.Where(Function(_Item) _Item.Contact.MeasurementDate = m_WomanAnthropometricContact.MeasurementDate AndAlso _Item.Contact.MeasurementDate <> TormevoDate.Today.Date).FirstOrDefault()

                        If itemFromHistoryList IsNot Nothing Then
                            ' already exist a height weight measurement with the measurement date. So error message should be displayed.
                            AddValidationError("MeasurementDate", StringTable.AnthropometricContact.ValidationErrorMessages.MeasurementWithThisDateAlreadyExists, MessageType.Erratum)
                            _isAddingHistory = False
                        End If

                    End If

                End If

                ' check if it is before the woman's date of birth, only if we don't already have an error.
                If _isAddingHistory AndAlso (DateDiff("d", value, Woman.DateOfBirth) > 0) Then
                    ' A positive difference means the birth date falls after the measurement
                    ' date.
                    AddValidationError("MeasurementDate", String.Format(StringTable.ValidationErrorMessages.DateFormats.CannotBeBeforeBirthDate, "woman"), MessageType.Erratum)
                    _isAddingHistory = False
                End If

                If _isAddingHistory AndAlso WomanAnthropometricHistoryList IsNot Nothing AndAlso WomanAnthropometricHistoryList.Count > 0 Then

                    ' When today's contact is already in the history, the form switches to
                    ' update mode with that contact's ID. Saving then overwrites it instead of
                    ' adding a second record for today.
                    Dim itemFromHistoryList As WomanAnthropometricContactHistoryItem = WomanAnthropometricHistoryList.Where(Function(_Item) _Item.Contact.MeasurementDate = m_WomanAnthropometricContact.MeasurementDate AndAlso _Item.Contact.MeasurementDate = TormevoDate.Today.Date).FirstOrDefault()
                    If Not itemFromHistoryList Is Nothing Then
                        'Update the Complete Contact to save measuremnt
                        m_UpdateContact = True
                        m_WomanAnthropometricContact.ID = itemFromHistoryList.Contact.ID

                    End If

                End If

                ' if contact is for today then update current complete Contact
                If _isAddingHistory AndAlso m_UpdateContact AndAlso m_WomanAnthropometricContact.MeasurementDate <> TormevoDate.Today.Date Then
                    m_UpdateContact = False
                    m_WomanAnthropometricContact.ID = 0
                End If

                ' A history row can be added only for a past measurement date.
                ' IsAddButtonEnabled raises no change of its own, so it is raised here.
                If m_WomanAnthropometricContact.MeasurementDate.Date < TormevoDate.Today.Date Then
                    Me.IsAddButtonEnabled = True
                    RaisePropertyChanged("IsAddButtonEnabled")
                Else
                    Me.IsAddButtonEnabled = False
                    RaisePropertyChanged("IsAddButtonEnabled")
                End If

            Else

                ' The stored value becomes the DateTime default. The required error is added
                ' only when no deferral reason is set.
                m_WomanAnthropometricContact.MeasurementDate = Nothing

                If (value Is Nothing) Then

                    If Me.HeightWeightDeferredReason Is Nothing Then
                        AddValidationError("MeasurementDate", StringTable.AnthropometricContact.ValidationErrorMessages.MeasurementDateRequired, MessageType.Erratum)
                    End If

                End If

            End If

            PageIsDirty = True
            RaisePropertyChanged("MeasurementDate")

        End Set
    End Property


    '*********End Modification ******************

#End Region 'End Exposed Properties

#End Region

#Region " Properties MeasurementsCapturedBy "
    ''' <summary>
    ''' <para>Lookups of App Users</para>
    ''' </summary>
    ''' <value></value>
    ''' <returns>List of Active User for current Clinic</returns>
    ''' <remarks></remarks>
    Public Shared Property ActiveAppUsersForCurrentClinic() As IList(Of AppUser)
        Get
            ' The list is shared by all instances and loaded once. While no clinic location is
            ' selected it stays Nothing and the load is retried on the next read. ToList gives
            ' a separate list, so users appended by MeasurmentsCapturedBy go into this cache
            ' only.
            If m_ActiveAppUsersForCurrentClinic Is Nothing Then
                If Not [Model].AppUser.SelectedClinicLocation Is Nothing Then
                    Dim _result As IList(Of Model.AppUser) = [Model].Clinic.ActiveUsersInCurrentClinic
                    m_ActiveAppUsersForCurrentClinic = _result.Select(Function(_Item) _Item).ToList
                End If
            End If
            Return m_ActiveAppUsersForCurrentClinic
        End Get
        Set(ByVal value As IList(Of AppUser))
            m_ActiveAppUsersForCurrentClinic = value
        End Set
    End Property

    ''' <summary>
    ''' True if the "Collected By" dropdown is enabled
    ''' </summary>
    Public Property IsCollectedByEnabled() As Boolean
        Get

            Return m_IsCollectedByEnabled
        End Get
        Set(ByVal value As Boolean)
            m_IsCollectedByEnabled = value
            RaisePropertyChanged("IsCollectedByEnabled")
        End Set
    End Property

    Public Property MeasurmentsCapturedBy() As AppUser
        Get

            ' A collector missing from the clinic's active users is fetched by ID and appended
            ' to the shared list, so the selected item is still found in the dropdown source.
            ' SingleOrDefault throws if an ID appears twice; appending only when absent keeps
            ' IDs unique.
            If m_WomanAnthropometricContact.MeasurementCollectedByAppUserID.HasValue Then

                Dim _result As AppUser = ActiveAppUsersForCurrentClinic.Where(Function(_item) _item.ID = m_WomanAnthropometricContact.MeasurementCollectedByAppUserID).SingleOrDefault()

                If _result Is Nothing Then
                    Dim _tempUser As AppUser = AppUser.GetUser(m_WomanAnthropometricContact.MeasurementCollectedByAppUserID.Value)
                    ActiveAppUsersForCurrentClinic.Add(_tempUser)
                    Return _tempUser
                Else
                    Return _result
                End If

            End If
            Return Nothing
        End Get
        Set(ByVal value As AppUser)

            ' A collector and a referral source are exclusive. Choosing a collector clears and
            ' locks the referral source, and clearing the collector unlocks it.
            If value IsNot Nothing Then
                m_WomanAnthropometricContact.MeasurementCollectedByAppUserID = value.ID
                ReferralSource = Nothing
                IsReferalSourceEnabled = False
            Else
                m_WomanAnthropometricContact.MeasurementCollectedByAppUserID = Nothing
                IsReferalSourceEnabled = True
            End If

            PageIsDirty = True
            RaisePropertyChanged("MeasurmentsCapturedBy")

        End Set
    End Property

#End Region 'Properties MeasurementsCapturedBy

#Region " Scanning Properties and Commands "

    Public ReadOnly Property ScanningDialogsVM As ScanningDialogsControlVM
        Get
            Return m_ScanningDialogsVM
        End Get
    End Property

    Public ReadOnly Property IsScannedDocumentListButtonEnabled() As Boolean
        Get
            Return (m_WomanAnthropometricContact.ScannedDocuments.Count > 0)
        End Get
    End Property
#End Region

#Region " Commands Properties and Commands "

    Public ReadOnly Property LengthWeightReferralSources As IList(Of Lookup.LengthWeightReferralSource)
        Get
            Return ConfigurationVM.LengthWeightReferralSources
        End Get
    End Property

    Public ReadOnly Property HeightWeightDeferredReasons() As IList(Of Lookup.HeightWeightDeferredReason)
        Get
            Return ConfigurationVM.HeightWeightDeferredReasons
        End Get
    End Property

    ''' <summary>
    ''' Gets and sets the height and weight deferral reason.
    ''' </summary>
    Public Property HeightWeightDeferredReason() As Lookup.HeightWeightDeferredReason
        Get

            If m_DeferredHeightWeightReason IsNot Nothing Then
                Return m_DeferredHeightWeightReason
            End If

            Return Nothing

        End Get
        Set(ByVal value As Lookup.HeightWeightDeferredReason)

            ' The reason is stored before the fields below are cleared. The MeasurementDate
            ' setter adds its required-date error only when no reason is set, and Validate
            ' skips every check while a reason is set. Clearing first would leave
            ' required-value errors on a deferred contact.
            m_DeferredHeightWeightReason = value

            ' Collected-by stays enabled only if it already was and no reason is set. Removing
            ' the reason does not enable it here.
            IsCollectedByEnabled = (IsCollectedByEnabled AndAlso value Is Nothing)

            m_WomanAnthropometricContact.lkHeightWeightDeferredReasonID = If(value IsNot Nothing, value.ID, CType(Nothing, Integer?))

            If m_DeferredHeightWeightReason IsNot Nothing Then
                MeasurementDate = Nothing
                HeightSmallValue = Nothing
                HeightFractionStdValue = Nothing
                WeightSmallValue = Nothing
                WeightLargeValue = Nothing
                'Sets orignal WIC Measurement fields to blank when deferral reason is selected
                MeasurmentsCapturedBy = Nothing
                ' Clearing the referral source, and the collector just above, runs their
                ' setters, which set the enabled flags of both dropdowns again. Their final
                ' state comes from these two calls, not from the assignment to
                ' IsCollectedByEnabled above.
                ReferralSource = Nothing

            End If

            RaisePropertyChanged("IsHeightWeightControlEnabled", "MeasurementDate", "HeightSmallValue", "HeightFractionStdValue", "WeightSmallValue", "WeightLargeValue", "MeasurmentsCapturedBy", "ReferralSource")

        End Set
    End Property
    ''' <summary>
    ''' Returns true if the Height/Weight controls should be active.
    ''' </summary>
    Public ReadOnly Property IsHeightWeightControlEnabled() As Boolean
        Get
            Return m_DeferredHeightWeightReason Is Nothing
        End Get
    End Property

    'save command
    Public ReadOnly Property SaveCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    'cancel command
    Public ReadOnly Property CancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    'clear command
    Public ReadOnly Property ClearCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnClearContact)
        End Get
    End Property


    'delete history command
    Public ReadOnly Property DeleteHistoryCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnDeleteHistory)
        End Get
    End Property

#Region " Command handlers for the scan buttons "

    Public ReadOnly Property ScanCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnScan, Function() Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property ScannedDocumentListCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnScannedDocumentList)
        End Get
    End Property
#End Region 'Scaning property and commands

    Public Property IsAddButtonEnabled As Boolean

    Public Property IsClearButtonEnabled As Boolean = True

    Public ReadOnly Property AddButtonCommand() As ICommand
        Get
            ' Enabled only when the page is editable and the measurement date is in the past.
            Return New RelayCommand(AddressOf OnAddButtonCommand, Function() Not PageIsReadOnly AndAlso IsAddButtonEnabled)
        End Get
    End Property


    ''' <summary>
    ''' The add itself happens in subscribers of AnthropometricContactAddButtonClicked; this
    ''' view model only publishes the event.
    ''' </summary>
    Private Sub OnAddButtonCommand(ByVal NavigateTo As Object)
        EventAggregatorservice.EventService.GetEvent(Of AnthropometricContactAddButtonClicked).Publish(True)
    End Sub


    Public ReadOnly Property ClearButtonCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnClearButtonCommand, Function() Not PageIsReadOnly AndAlso IsClearButtonEnabled)
        End Get
    End Property

    Private Sub OnClearButtonCommand(ByVal NavigateTo As Object)
        'Forces the page to be cleared
        EventAggregatorservice.EventService.GetEvent(Of AnthropometricContactClearButtonClicked).Publish(True)
    End Sub
#End Region 'End Command

#Region " private and Public Method "

    ''' <summary>
    ''' Each checked row is deleted by its history model ID. The grid is then rebuilt from the
    ''' woman's stored history and the form is cleared.
    ''' </summary>
    Private Sub OnDeleteHistory(ByVal NavigateTo As Object)
        If (m_WomanAnthropometricHistory IsNot Nothing) Then

            For Each _historyItem As WomanAnthropometricContactHistoryItemVM In m_WomanAnthropometricHistory
                If _historyItem.DeleteHistory = True Then
                    m_Woman.DeleteAnthropometricContactHistoryItem(_historyItem.HistoryModel.ID)
                End If
            Next

        End If

        'clear the history data grid
        m_WomanAnthropometricHistory.Clear()

        'Update the History Data Grid
        RefreshHistory()

        'Forces the page to be cleared
        OnClearContact(NavigateTo)

    End Sub

    ''' <summary>
    ''' A new collection replaces the old one, so the change must be raised for the grid to bind
    ''' to it.
    ''' </summary>
    Public Sub RefreshHistory()

        'Update the History Data Grid with latest history
        m_WomanAnthropometricHistoryList = m_Woman.GetAnthropometricContactHistoryForWoman()

        Me.WomanAnthropometricHistory = New ObservableCollection(Of WomanAnthropometricContactHistoryItemVM)

        For Each historyItem In m_WomanAnthropometricHistoryList
            Me.WomanAnthropometricHistory.Add(New WomanAnthropometricContactHistoryItemVM(historyItem))
        Next

        RaisePropertyChanged("WomanAnthropometricHistory")
    End Sub


    ''' <summary>
    ''' Adds height weight deferral to alert (need to add a function, that calls the GetActiveAlertsForFamily
    ''' method and adds it to the list independent of other processing).
    ''' This method will add a Alert, if current WOC has defaulted thier Anthropometric measurment
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetAlerts()

        ' An alert is added only when a deferral reason with a positive ID is set and the
        ' woman has a positive family ID.
        If (Me.HeightWeightDeferredReason IsNot Nothing) AndAlso (Me.HeightWeightDeferredReason.ID > 0) Then

            Dim _FamilyID As Integer = Me.m_Woman.FamilyID

            If (_FamilyID > 0) Then

                Dim _Alerts As List(Of AlertFamily) = AlertFamily.GetActiveAlertsforFamily(_FamilyID)

                ' An active alert for this woman with the same system alert ID prevents a
                ' second one; alerts of other family members do not count. The same ID is used
                ' for the new alert and for its configured text.
                Dim _System As AlertFamily = _Alerts.Where(Function(_Item As AlertFamily) _Item.IsActive() AndAlso (_Item.IndividualID = Me.m_Woman.ID) AndAlso (_Item.SystemAlertID = 16)).Select(Function(_Item) _Item).FirstOrDefault()

                If (_System Is Nothing) Then

                    Dim _newSystemAlert As New AlertFamily()

                    _newSystemAlert.SystemAlertID = 16
                    _newSystemAlert.FamilyID = _FamilyID
                    _newSystemAlert.IndividualID = Me.m_Woman.ID()
                    _newSystemAlert.StartDate = TormevoDate.Today

                    _newSystemAlert.IsActive = True
                    _newSystemAlert.IsDismissed = False
                    _newSystemAlert.Text = Tormevo.Model.Configuration.Current.SystemAlerts.Where(Function(_Item) _Item.ID = 16).Select(Function(_Item) _Item.Text).SingleOrDefault()

                    _newSystemAlert.Save()

                End If
            End If
        End If
    End Sub

    Private Sub OnSave(ByVal NavigateTo As Object)

        ' Alerts are written before any save, so a deferral alert exists even if a later save
        ' fails.
        Me.CopyData()

        SetAlerts()

        'save changes to the contact
        Tormevo.Clinic.ViewModel.Services.FileService.Current.SaveFiles(Of ContactScannedDocument)(m_WomanAnthropometricContact.ScannedDocuments)

        Dim _scannedDocIDList As New List(Of Integer)

        ' A contact without a staff ID gets the logged-in user.
        If m_WomanAnthropometricContact.ContactStaffAppUserID = 0 Then
            m_WomanAnthropometricContact.ContactStaffAppUserID = AppUser.LoggedInUser.ID
        End If

        ' A null MeasurementDate makes the lifted comparison Nothing, which If treats as
        ' False, so a contact without a measurement date never updates the delivery weight.
        If ((Woman.WicCategory = Model.WicCategory.Breastfeeding) OrElse (m_Woman.WicCategory = Model.WicCategory.Postpartum)) AndAlso (Me.Application.PregnancyID.HasValue) AndAlso (Me.MeasurementDate = m_Application.Pregnancy.DeliveryDate) Then
            m_Application.Pregnancy.UpdatePregnancyWeightAtDelivery(m_Application.PregnancyID.Value, Me.Weight.TotalWeightInGrams)

            'Update the woman's applicant record total weight @ delivery (that is saved in the Enrollment table and used to print the WIC Food Instrument)
            EventAggregatorservice.EventService.GetEvent(Of UpdateCurrentApplicantEvent).Publish(Me.Application.Individual)

        End If

        m_WomanAnthropometricContact.IsMeasurementStandard = Me.IsMeasurementStandard
        ' save changes to anthropometric to the woman

        m_Woman.SaveWomanAnthropometricContact(m_WomanAnthropometricContact)

        ' If Contact is today only
        Dim itemFromHistoryList As WomanAnthropometricContactHistoryItem = Nothing

        If m_WomanAnthropometricContact.lkHeightWeightDeferredReasonID <= 0 Then
            'If Contact is for the previous days
            If WomanAnthropometricHistoryList IsNot Nothing AndAlso WomanAnthropometricHistoryList.Count > 0 Then
                itemFromHistoryList = WomanAnthropometricHistoryList.Where(Function(_Item) _Item.Contact.MeasurementDate.Date > m_WomanAnthropometricContact.MeasurementDate.Date).FirstOrDefault()
            End If
        End If
        ' For a measured contact, a history entry with a later measurement date keeps this
        ' save from replacing the application's contact, so the application holds the newest
        ' measurement. Saving a measurement dated last week while a history entry exists for
        ' yesterday stores it on the woman only.
        If (itemFromHistoryList Is Nothing) Then

            'Populates a default Referral Source for Original Measurments incase of a Erratum message is disimmed and No measurement was added
            If Me.ReferralSource Is Nothing AndAlso Not Me.IsReferalSourceEnabled Then
                ' The first WIC clinic source in configuration order is used.
                Me.ReferralSource = CType(Tormevo.Model.Configuration.Current.LengthWeightReferralSources.Where(Function(_S) _S.IsWICClinic).FirstOrDefault(), Lookup.LengthWeightReferralSource)
            End If

            'save changes to the woman
            m_Application.AddOrUpdateAnthropometricContact(m_WomanAnthropometricContact)
        End If

        'Do this after the code that does not need to wait for the WCF call to phalcon
        If SystemConfiguration.Current.PhalconIntegrated AndAlso
           AppUser.SelectedStateAgency.StateID = 21 Then
            ' The remote send runs asynchronously after all local saves. Without navigation
            ' data both dictionaries are passed as Nothing. Otherwise each holds one entry,
            ' keyed by TormevoID, or by the woman's ParticipantID when TormevoID is
            ' empty.
            StartAsynchronousTasks(New Action() {Sub()
                                                     Dim valueNotFoundDictionary As Dictionary(Of String, String) = Nothing
                                                     Dim CHRNumberDict As Dictionary(Of String, String) = Nothing

                                                     If ParticipantServicesNavigationManager.Current.PhalconURLData IsNot Nothing Then
                                                         With ParticipantServicesNavigationManager.Current.PhalconURLData
                                                             valueNotFoundDictionary = New Dictionary(Of String, String)
                                                             CHRNumberDict = New Dictionary(Of String, String)
                                                             Dim ID As String = .TormevoID
                                                             If String.IsNullOrEmpty(ID) Then
                                                                 ID = m_Woman.ParticipantID
                                                             End If

                                                             valueNotFoundDictionary.Add(ID, .PhalconID)
                                                             CHRNumberDict.Add(ID, .CHRNumber)
                                                         End With
                                                     End If

                                                     Tormevo.Model.Family.SendIndividualDataToPhalcon(AppUser.LoggedInUser.UserName, (New Individual() {m_Woman}).ToList(),
                                                                                                         Tormevo.Model.Clinic.Current.ID,
                                                                                                         valueNotFoundDictionary,
                                                                                                         CHRNumberDict)

                                                 End Sub})
        End If
    End Sub
    Private Sub CopyData()

        m_WomanAnthropometricContact.IsMeasurementStandard = Me.IsMeasurementStandard

    End Sub
    Private Sub OnCancel(ByVal NavigateTo As Object)

        OnClearContact(NavigateTo)

        ' the message to navigate back is only sent via Cancel (button)  or by clicking on the status area (check PageViewModelBase.vb for reference)
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub
    ''' <summary>
    ''' Validation errors are cleared first, so the summary does not keep messages for values
    ''' about to be reset.
    ''' </summary>
    Private Sub OnClearContact(ByVal NavigateTo As Object)

        'Reset the Validation messages and hide the Summary control
        Me.ClearAllValidationErrors()
        Me.IsValidationErrorSummaryVisible = False

        ContactDate = TormevoDate.Today
        ' Zero, not Nothing, leaves zero-valued Height and Weight objects, which the getters
        ' show as blank.
        WeightLargeValue = 0
        WeightSmallValue = 0
        HeightSmallValue = 0
        'Sets orignal WIC Measurement fields to blank when clear button is pressed
        ContactStaff = Nothing
        ' ID 0 makes the next save create a new contact.
        m_WomanAnthropometricContact.ID = 0

        Me.RaisePropertyChanged()

        RaisePropertyChanged("IsScannedDocumentListButtonEnabled")

    End Sub

    Private Sub OnScan(ByVal param As Object)
        ' The dialog works on the contact's own document collection. The callback re-raises
        ' the list button state because the count may have changed.
        m_ScanningDialogsVM.OpenScannerDialog(m_WomanAnthropometricContact.ScannedDocuments, AddressOf OnScannerSaveButtonPressed, Nothing)

    End Sub

    Private Sub OnScannerSaveButtonPressed()

        RaisePropertyChanged("IsScannedDocumentListButtonEnabled")

    End Sub

    Private Sub OnScannedDocumentList(ByVal param As Object)
        m_ScanningDialogsVM.OpenScannedDocumentsListDialog(m_WomanAnthropometricContact.ScannedDocuments, AddressOf OnScannedDocumentListSaveButtonPressed, Nothing)
    End Sub

    Private Sub OnScannedDocumentListSaveButtonPressed()

        RaisePropertyChanged("IsScannedDocumentListButtonEnabled")

    End Sub

#End Region

#Region " Validation "


    ''' <summary>
    '''  Checks the current value of the woman's anthropometric contact for errors
    ''' </summary>
    Public Sub Validate(ByVal propertyName As String)


        'don't validate if weight/height is marked as deferred.
        If (HeightWeightDeferredReason Is Nothing) Then

            ' A null weight adds no error and a zero total is a hard error. Any other value is
            ' range-checked in ounces or kilograms, following the current unit.
            If (String.Equals(propertyName, "WeightLargeValue")) Then
                Me.ClearValidationErrors("WeightLargeValue")

                If Not Me.m_WomanAnthropometricContact.Weight Is Nothing Then

                    If (Me.m_WomanAnthropometricContact.Weight.TotalWeightInGrams = 0) Then
                        AddValidationError("WeightLargeValue", StringTable.AnthropometricContact.ValidationErrorMessages.Weight, MessageType.Erratum)

                    End If


                    If (Me.m_WomanAnthropometricContact.Weight.TotalWeightInGrams <> 0) Then

                        If (IsMeasurementStandard) Then

                            ' Implausible or below-minimum results are warnings that let the
                            ' value stand. Results above the maximum or beyond the absolute
                            ' limits are errata, the hard errors. The message shows the limits
                            ' in the same unit.
                            Dim result As New WICElementValidationResultWeightHelper(WICElementRangeValidation.Validate(WICElement.AnthroWeightOunces, Me.m_WomanAnthropometricContact.Weight.TotalWeightInOunces))

                            'check the reported Anthropometric weight
                            Select Case result.Result

                                Case WICElementValidationResult.Value_OK
                                    'value is within range, no error message

                                Case WICElementValidationResult.Value_OOR_Implausible, WICElementValidationResult.Value_OOR_OK, WICElementValidationResult.Value_LessThanMinimum
                                    'AddValidationError does an equality check to prevent duplicates
                                    AddValidationError("WeightLargeValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.WeightOutOfrange_Implausible, result.StandardMinValue.DisplayString(IsMeasurementStandard), result.StandardMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Warning)

                                Case WICElementValidationResult.Value_GreaterThanAbsoluteMaximum, WICElementValidationResult.Value_GreaterThanMaximum, WICElementValidationResult.Value_LessThanAbsoluteMinimum
                                    'AddValidationError does an equality check to prevent duplicates
                                    AddValidationError("WeightLargeValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.WeightOutOfrange_Impossible, result.StandardMinValue.DisplayString(IsMeasurementStandard), result.StandardMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Erratum)

                                Case Else
                                    'don't add any error message
                            End Select
                        Else
                            Dim result As New WICElementValidationResultWeightHelper(WICElementRangeValidation.Validate(WICElement.AnthroWeightKilograms, Me.m_WomanAnthropometricContact.Weight.TotalWeightInKiloGrams))

                            'check the reported Anthropometric weight
                            Select Case result.Result

                                Case WICElementValidationResult.Value_OK
                                    'value is within range, no error message

                                Case WICElementValidationResult.Value_OOR_Implausible, WICElementValidationResult.Value_OOR_OK, WICElementValidationResult.Value_LessThanMinimum
                                    'AddValidationError does an equality check to prevent duplicates
                                    AddValidationError("WeightLargeValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.WeightOutOfrange_Implausible, result.MetricMinValue.DisplayString(IsMeasurementStandard), result.MetricMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Warning)

                                Case WICElementValidationResult.Value_GreaterThanAbsoluteMaximum, WICElementValidationResult.Value_GreaterThanMaximum, WICElementValidationResult.Value_LessThanAbsoluteMinimum
                                    'AddValidationError does an equality check to prevent duplicates
                                    AddValidationError("WeightLargeValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.WeightOutOfrange_Impossible, result.MetricMinValue.DisplayString(IsMeasurementStandard), result.MetricMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Erratum)

                                Case Else
                                    'don't add any error message
                            End Select

                        End If

                    End If
                End If

                'The WeightFractionStdValue is treated specially because it affects the TotalLengthInInches when selected.
                'the WeightSmallValue is treated specially because it changes both the TotalLengthInInches AND the LengthTruncatedToWholeNumber
                'the WeightLargeValue is treated specially because it changes both the TotalLengthInInches, but NOT the LengthTruncatedToWholeNumber
                'BMI and W@L are updated only when Height or Weight changes.
                RaisePropertyChanged("WeightFractionStdValue", "WeightSmallValue", "WeightLargeValue", "BMI", "WeightToLengthPercentile")

            End If

            'treat the HeightSmallValue specially so that it validates whenever anything in the Height object changes.
            If (String.Equals(propertyName, "HeightSmallValue")) Then

                'clear current errors
                Me.ClearValidationErrors("HeightSmallValue")

                ' A null height adds no error and a zero length is a hard error.
                If Not Me.m_WomanAnthropometricContact.Height Is Nothing Then

                    'changed so that the contact staff, height, weight error show even when left blank.
                    If (Me.m_WomanAnthropometricContact.Height.Length = 0) Then
                        AddValidationError("HeightSmallValue", StringTable.AnthropometricContact.ValidationErrorMessages.Height, MessageType.Erratum)
                    End If


                    If (Me.m_WomanAnthropometricContact.Height.Length <> 0) Then

                        If (Me.IsMeasurementStandard) Then

                            ' Checked in inches or centimeters following the current unit,
                            ' with the same warning and erratum split as weight.
                            Dim _HeightHelper As New WICElementValidationResultHeightHelper(WICElementRangeValidation.Validate(WICElement.AnthroHeightInches, Me.m_WomanAnthropometricContact.Height.TotalLengthInInches))

                            Select Case _HeightHelper.Result

                                Case WICElementValidationResult.Value_OK
                                    'value is within range, no error message

                                Case WICElementValidationResult.Value_OOR_Implausible, WICElementValidationResult.Value_OOR_OK, WICElementValidationResult.Value_LessThanMinimum
                                    '6341 - Shown with MessageType.Warning to only show it in a Warning state
                                    AddValidationError("HeightSmallValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.HeightOutOfrange_Implausible, _HeightHelper.StandardMinValue.DisplayString(IsMeasurementStandard), _HeightHelper.StandardMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Warning)

                                Case WICElementValidationResult.Value_GreaterThanAbsoluteMaximum, WICElementValidationResult.Value_GreaterThanMaximum, WICElementValidationResult.Value_LessThanAbsoluteMinimum
                                    'AddValidationError checks for duplicate error messages itself
                                    AddValidationError("HeightSmallValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.HeightOutOfrange_Impossible, _HeightHelper.StandardMinValue.DisplayString(IsMeasurementStandard), _HeightHelper.StandardMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Erratum)

                                Case Else
                                    'don't add any error message
                            End Select

                        Else

                            Dim _HeightHelper As New WICElementValidationResultHeightHelper(WICElementRangeValidation.Validate(WICElement.AnthroHeightCentimeters, Me.m_WomanAnthropometricContact.Height.TotalCentimeters))


                            Select Case _HeightHelper.Result

                                Case WICElementValidationResult.Value_OK
                                    'value is within range, no error message

                                Case WICElementValidationResult.Value_OOR_Implausible, WICElementValidationResult.Value_OOR_OK, WICElementValidationResult.Value_LessThanMinimum
                                    '6341 - Shown with MessageType.Warning to only show it in a Warning state
                                    AddValidationError("HeightSmallValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.HeightOutOfrange_Implausible, _HeightHelper.MetricMinValue.DisplayString(IsMeasurementStandard), _HeightHelper.MetricMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Warning)

                                Case WICElementValidationResult.Value_GreaterThanAbsoluteMaximum, WICElementValidationResult.Value_GreaterThanMaximum, WICElementValidationResult.Value_LessThanAbsoluteMinimum
                                    'AddValidationError checks for duplicate error messages itself
                                    AddValidationError("HeightSmallValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.HeightOutOfrange_Impossible, _HeightHelper.MetricMinValue.DisplayString(IsMeasurementStandard), _HeightHelper.MetricMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Erratum)

                                Case Else
                                    'don't add any error message
                            End Select

                        End If

                    End If
                End If

                'The HeightFractionStdValue is treated specially because it affects the TotalLengthInInches when selected.
                'the HeightSmallValue is treated specially because it changes both the TotalLengthInInches AND the LengthTruncatedToWholeNumber
                'the HeightLargeValue is treated specially because it changes both the TotalLengthInInches, but NOT the LengthTruncatedToWholeNumber
                'BMI and W@L are updated only when Height or Weight changes.
                RaisePropertyChanged("Height", "HeightFractionStdValue", "HeightSmallValue", "BMI")

            End If

        End If

    End Sub
#End Region

#Region " Pre Save validation "
    ''' <summary>
    ''' Height weight can be deferred only if defer date is at least one day less then today's date
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        ' A second deferral on the same day is refused. When the latest history contact by
        ' contact date is from today and is already deferred, a hard error is added.
        If HeightWeightDeferredReason IsNot Nothing Then

            Dim _itemFromHistory As WomanAnthropometricContactHistoryItem = Nothing

            If (m_Application.AnthropometricContact IsNot Nothing) Then
                If WomanAnthropometricHistoryList IsNot Nothing Then
                    _itemFromHistory = WomanAnthropometricHistoryList.OrderByDescending(Function(x) x.Contact.ContactDate).FirstOrDefault
                End If
                If _itemFromHistory IsNot Nothing Then

                    If DateDiff(DateInterval.Day, _itemFromHistory.Contact.ContactDate, TormevoDate.Today.Date) < 1 Then

                        If ((_itemFromHistory.Contact).lkHeightWeightDeferredReasonID > 0) Then
                            AddValidationError("HeightWeightDeferredReason", StringTable.BioChemicalContact.ValidationErrorMessages.DeferredAnthro, MessageType.Erratum)
                            RaisePropertyChanged("HeightWeightDeferredReason")
                        End If

                    End If
                End If
            End If

        End If
        ' Re-assigning zero runs the setters, which rebuild the value and call Validate. A
        ' blank height or weight therefore shows its required error before saving, unless a
        ' deferral reason is set. An empty (Nothing) value counts as blank only without a reason,
        ' so a deferred contact stays empty.
        If If(m_WomanAnthropometricContact.Weight Is Nothing, HeightWeightDeferredReason Is Nothing, m_WomanAnthropometricContact.Weight.TotalWeightInGrams = 0) Then
            WeightSmallValue = 0
        End If
        If If(m_WomanAnthropometricContact.Height Is Nothing, HeightWeightDeferredReason Is Nothing, m_WomanAnthropometricContact.Height.Length = 0) Then
            HeightSmallValue = 0
        End If
    End Sub
#End Region

#Region " Child Specific Ordered Properties for the left hand Contact Page "

    ''' <summary>
    ''' Child Head circumference is only visialbe for child under 36 months and for woman pregnant more then 9 months
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsChildHCControlVisible() As Boolean
        Get
            ' Delegates to the shared ChildAnthropometricContact property.
            Return ChildAnthropometricContact.IsChildHCControlVisible
        End Get
    End Property

    ''' <summary>
    ''' Displays the number of weeks pregnant.
    ''' </summary>
    Public ReadOnly Property CurrentWeeksGestation() As Integer?
        Get
            ' Reading Application reloads m_Application, so the return reads the same reloaded
            ' pregnancy. Zero weeks shows as blank.
            If Application.Pregnancy.CurrentWeeksInGestation > 0 Then
                Return m_Application.Pregnancy.CurrentWeeksInGestation
            End If
            Return Nothing
        End Get
    End Property


    Public ReadOnly Property IsCurrentWeeksGestationVisible() As Boolean
        Get
            Return Woman.WicCategory = Model.WicCategory.Pregnant

        End Get
    End Property
#End Region

End Class
