' Adapts one Organization model for a selection list. Most properties read and write straight
' through to the wrapped model, while Miles, FinalAddress, ContactPersons, the selection and
' eligibility flags and Individuals live only in this object. Setters for the editable fields
' raise change notifications by property name so bound views refresh. Selection ties three steps
' together: changing IsSelected marks the page dirty, fires OnOrganizationSelectionChanged, then
' notifies, and clearing IsEligible forces a deselection through that same path. The constructor
' must store the model before anything else, because every pass-through setter dereferences it.
Imports Tormevo.Model
Imports Tormevo.Model.Lookup


Public Class OrganizationVM
	Inherits ViewModelBase
	''' <summary>
	''' FinalAddress and ContactPersons are stored here only, never copied to or from the model, and
	''' their setters raise no change notification.
	''' </summary>
	Private m_FinalAddress As String
	Private m_ContactPersons As String
	''' <summary>
	''' Seeded once from the model's Miles in the constructor; later changes stay in this object.
	''' </summary>
	Private m_Miles As Double
	#Region "Private Data Section"
	Private m_Organization As Organization
	Private m_IsSelected As Boolean = False
	''' <summary>
	''' Organizations start eligible and unselected.
	''' </summary>
	Private m_IsEligible As Boolean = True
	''' <summary>
	''' Starts as an empty list so callers can add to it without first assigning one.
	''' </summary>
	Private m_Individuals As New List(Of Individual)
	Private m_HasSystemSuggestedOrganization As Boolean = False
	#End Region

	#Region "Property Section"

	''' <summary>
	''' The ID properties read and write the wrapped model directly and raise no change
	''' notifications.
	''' </summary>
	Public Property ContactPersonID() As System.Nullable(Of Integer)
		Get
			Return m_Organization.ContactPersonID
		End Get
		Set(ByVal value As System.Nullable(Of Integer))
			m_Organization.ContactPersonID = value
		End Set
	End Property

	Public Property PhysicalAddressID() As Integer
		Get
			Return m_Organization.PhysicalAddressID
		End Get
		Set(ByVal value As Integer)
			m_Organization.PhysicalAddressID = value
		End Set
	End Property

	Public Property MailingAddressID() As System.Nullable(Of Integer)
		Get
			Return m_Organization.MailingAddressID
		End Get
		Set(ByVal value As System.Nullable(Of Integer))
			m_Organization.MailingAddressID = value
		End Set
	End Property

	Public Property ID As Integer
	Get
		Return m_Organization.ID
	End Get
	Set(value As Integer)
		m_Organization.ID = value
	End Set
	End Property

	''' <summary>
	''' Returns the wrapped model itself, so edits made through the pass-through setters are visible
	''' on it.
	''' </summary>
	Public ReadOnly Property Orginization As Tormevo.Model.Organization
	Get
		Return m_Organization
	End Get
	End Property

	Public Property Miles As Double
	Get
		Return m_Miles
	End Get
		Set(value As Double)
			m_Miles = value
			' Among the values stored only in this object, Miles is the one whose setter notifies
			' the view.
			RaisePropertyChanged("Miles")
		End Set
	End Property
	Public Property FinalAddress As String
	Get
		Return m_FinalAddress
	End Get
	Set(value As String)
		m_FinalAddress = value
	End Set
	End Property
	Public Property ContactPersons As String
		Get
			Return m_ContactPersons
		End Get
		Set(value As String)
			m_ContactPersons = value
		End Set
	End Property
	Public Property Name As String
	Get
		Return m_Organization.Name
	End Get
		Set(ByVal value As String)
			m_Organization.Name = value
			RaisePropertyChanged("Name")
		End Set
	End Property


	Public Property ReferralType As Tormevo.Model.Lookup.ReferralType
	Get
		Return m_Organization.ReferralType
	End Get
	Set(ByVal value As Tormevo.Model.Lookup.ReferralType)
		m_Organization.ReferralType = value
		RaisePropertyChanged("ReferralType")
		End Set
	End Property

	Public Property ContactPerson As Model.Person
	Get
		Return m_Organization.ContactPerson
	End Get
	Set(ByVal value As Model.Person)
		m_Organization.ContactPerson = value
	End Set
	End Property

	Public Property PhysicalAddress As Address
	Get
		Return m_Organization.PhysicalAddress
	End Get
	Set(ByVal value As Address)
		m_Organization.PhysicalAddress = value
		End Set
	End Property


	Public Property MailingAddress As Address
	Get
		Return m_Organization.MailingAddress
	End Get
	Set(ByVal value As Address)
		m_Organization.MailingAddress = value
	End Set
	End Property

	Public Property TelephoneNumber As String
	Get
		Return m_Organization.TelephoneNumber
	End Get
	Set(ByVal value As String)
		m_Organization.TelephoneNumber = value
		RaisePropertyChanged("TelephoneNumber")
	End Set
	End Property

	Public Property WebsiteURL As String
	Get
		Return m_Organization.WebsiteURL
	End Get
	Set(ByVal value As String)
		m_Organization.WebsiteURL = value
		RaisePropertyChanged("WebsiteURL")
	End Set
	End Property

	Public Property Comments As String
	Get
		Return m_Organization.Comments
	End Get
	Set(ByVal value As String)
		m_Organization.Comments = value
		RaisePropertyChanged("Comments")
	End Set
	End Property

	Public Property IsSelected As Boolean
	Get
		Return m_IsSelected
		End Get
		Set(ByVal val As Boolean)
			PageIsDirty = True 'set first so if submitFood is called the page is invalidate dfirst
			' The field is set before the event so OnOrganizationSelectionChanged handlers read
			' the new value through IsSelected.
			m_IsSelected = val
			RaiseEvent OnOrganizationSelectionChanged()
			RaisePropertyChanged("IsSelected")
		End Set
	End Property


	Public Property IsEligible As Boolean
		Get
			Return m_IsEligible
		End Get
		Set(ByVal val As Boolean)
			m_IsEligible = val
			' Deselecting goes through the IsSelected setter, so the page is marked dirty and the
			' selection-changed event fires. Making an organization eligible again does not
			' reselect it. Example: starting selected and eligible, setting IsEligible to False
			' leaves IsSelected False after one selection event.
			If Not m_IsEligible AndAlso IsSelected Then
				IsSelected = False
			End If
			RaisePropertyChanged("IsEligible")
		End Set
	End Property

	Public Property HasSystemSuggestedOrganization As Boolean
		Get
			Return m_HasSystemSuggestedOrganization
		End Get
		Set(ByVal value As Boolean)
			m_HasSystemSuggestedOrganization = value
			RaisePropertyChanged("HasSystemSuggestedOrganization")
		End Set
	End Property

	Public Property Individuals As List(Of Individual)
		Get
			Return m_Individuals
		End Get
		Set(value As List(Of Individual))
			m_Individuals = value
		End Set
	End Property

	Public Event OnUpdate()

	Public Event OnOrganizationSelectionChanged()


	#Region "View Model CRUD Updates"
	'This region contains the properties that should be inflated in the child view model

	Public Property HoursOfOperationVM As List(Of HoursOfOperation)
		Get
			' Returns the model's own HoursOfOperations list, so changes to it change the model.
			Return m_Organization.HoursOfOperations
		End Get
		Set(ByVal value As List(Of HoursOfOperation))
			m_Organization.HoursOfOperations = value
			RaisePropertyChanged("HoursOfOperationVM")
		End Set
	End Property


		Public Property IsActive As Boolean
		Get
			Return m_Organization.IsActive
		End Get
		Set(value As Boolean)
			m_Organization.IsActive = value
			RaisePropertyChanged("IsActive")
		End Set
	End Property

	#End Region 'View Model CRUD Updates

#End Region

#Region "Constructor(s)"

	''' <summary>
	''' modelOrg must not be Nothing: m_Organization is assigned first because every setter below
	''' writes through to it, and reading modelOrg.ID on Nothing would fail.
	''' </summary>
	Public Sub New(modelOrg As Organization)
		m_Organization = modelOrg
		Me.ID = modelOrg.ID
		Me.Name = modelOrg.Name
		Me.ReferralType = modelOrg.ReferralType
		Me.ContactPerson = modelOrg.ContactPerson
		Me.PhysicalAddress = modelOrg.PhysicalAddress
		Me.MailingAddress = modelOrg.MailingAddress
		Me.TelephoneNumber = modelOrg.TelephoneNumber
		Me.WebsiteURL = modelOrg.WebsiteURL
		Me.Comments = modelOrg.Comments
		' Written to the field, bypassing the setter, so no Miles notification is raised here.
		Me.m_Miles = modelOrg.Miles
		Me.ContactPersonID = modelOrg.ContactPersonID
		Me.PhysicalAddressID = modelOrg.PhysicalAddressID
		Me.MailingAddressID = modelOrg.MailingAddressID
		' Set last so the new view model starts with PageIsDirty False, whatever the setters above
		' did.
		Me.PageIsDirty = False

	End Sub

#End Region

End Class
