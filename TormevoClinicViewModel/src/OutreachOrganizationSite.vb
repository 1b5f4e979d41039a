' Holds the fields of one outreach organization site for binding: the type lookup id, name,
' physical and mailing addresses, phone and fax numbers with their ids, email, website, hours of
' operation and the site's contact-person view models. Apart from the wrapped model and the
' physical address, every property is a plain field. Only the model setter raises a change
' notification. ID comes from the wrapped model when one is set, otherwise from a local field. The
' physical address is fetched from the inventory data service by that ID the first time it is
' read.
Imports System
Imports Tormevo.Model
Imports System.Linq
Imports System.Windows
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Framework
Imports PdfSharp.Wrapper
Imports System.Windows.Controls.Primitives
Imports System.Windows.Documents
Imports System.Drawing
Imports System.Printing
Imports Microsoft.Win32
Imports System.Transactions
Imports Microsoft.Practices.Composite.Presentation.Regions
Imports Tormevo.ProxyService
Imports System.Drawing.Imaging


Public Class OutreachOrganizationSite
   Inherits ViewModelBase

#Region "Fields"
   Private m_ID As Integer
   Private m_OutreachOrganizationSiteModel As Tormevo.Model.OutreachOrganizationSite
   Private m_OutreachOrganizationSite As OutreachOrganizationSite
   Private m_OutreachOrganizationID As Integer
   Private m_lkOutreachOrganizationSiteTypeID As Integer?
   Private m_Name As String
   Private m_CurrentPhysicalAddress As Tormevo.Model.Address
   Private m_MailingAddressID As Integer?
   Private m_IsMailAddressDifferent As Boolean?
   Private m_MailAddress As Tormevo.Model.Address
   Private m_TelephoneNumberID As Integer?
   Private m_TelephoneNumber As String
   Private m_FaxNumberID As Integer?
   Private m_FaxNumber As String
   Private m_EmailAddress As String
   Private m_WebsiteURL As String
   Private m_Comments As String

   Private m_OutreachOrganizationHoursOfOperations As List(Of Tormevo.Model.OutreachOrganizationHoursOfOperation)

   Private m_OutreachOrganizationContactPerson As OutreachOrganizationContactPerson
   Private m_OutreachOrganizationContactPersons As List(Of OutreachOrganizationContactPerson)

   Private m_OutreachOrganizationSiteType As Lookup.OutreachOrganizationSiteType

   Private m_OutreachOrganizationSitePhysicalAddress As Tormevo.Model.Address

#End Region

#Region "Constructors"
   ''' <summary>
   ''' Each constructor starts with an empty contact list, so OutreachOrganizationContactPersons is
   ''' not Nothing unless the setter assigns Nothing.
   ''' </summary>
   Public Sub New()
      Me.m_OutreachOrganizationContactPersons = New List(Of OutreachOrganizationContactPerson)
   End Sub
   ''' <summary>
   ''' Only stores the model; fields such as Name and the numbers are not filled from it.
   ''' </summary>
   Public Sub New(ByVal OutreachOrganizationSite As Tormevo.Model.OutreachOrganizationSite)
      Me.m_OutreachOrganizationContactPersons = New List(Of OutreachOrganizationContactPerson)
      Me.m_OutreachOrganizationSiteModel = OutreachOrganizationSite
   End Sub
   ''' <summary>
   ''' Keeps a reference to another site view model without copying any of its values.
   ''' </summary>
   Public Sub New(ByVal OutreachOrganizationSite As OutreachOrganizationSite)
      Me.m_OutreachOrganizationContactPersons = New List(Of OutreachOrganizationContactPerson)
      Me.m_OutreachOrganizationSite = OutreachOrganizationSite
   End Sub
#End Region
#Region "Model"
   ''' <summary>
   ''' Replacing the model also changes what ID returns, but ID and PhysicalAddress get no
   ''' notification, and an address already loaded is not reloaded.
   ''' </summary>
   Public Property OutreachOrganizationSiteModel As Tormevo.Model.OutreachOrganizationSite
      Get
         Return Me.m_OutreachOrganizationSiteModel
      End Get
      Set(ByVal value As Tormevo.Model.OutreachOrganizationSite)
         Me.m_OutreachOrganizationSiteModel = value
         RaisePropertyChanged("OutreachOrganizationSiteModel")
      End Set
   End Property
   Public Property ID As Integer
      Get
         ' With a model set, its ID wins and values given to the setter are ignored until the
         ' model is cleared; with none, the setter's value, default 0, is used.
         If Not m_OutreachOrganizationSiteModel Is Nothing Then
            Return Me.m_OutreachOrganizationSiteModel.ID
         Else
            Return m_ID
         End If
      End Get
      Set(ByVal value As Integer)
         m_ID = value
      End Set
   End Property
   Public Property OutreachOrganizationID As Integer
      Get
         Return Me.m_OutreachOrganizationID
      End Get
      Set(ByVal value As Integer)
         Me.m_OutreachOrganizationID = value
      End Set
   End Property
   Public Property lkOutreachOrganizationSiteTypeID As Integer?
      Get
         Return Me.m_lkOutreachOrganizationSiteTypeID
      End Get
      Set(ByVal value As Integer?)
         Me.m_lkOutreachOrganizationSiteTypeID = value
      End Set
   End Property
   Public Property Name As String
      Get
         Return Me.m_Name
      End Get
      Set(ByVal value As String)
         Me.m_Name = value
      End Set
   End Property

   Public Property PhysicalAddress As Tormevo.Model.Address
      Get
         ' Loaded once on first read and cached; if the service returns Nothing, the next read
         ' calls it again. Assigning through the setter replaces the cache without a service call.
         If m_OutreachOrganizationSitePhysicalAddress Is Nothing Then
            ' Uses ID as it stands at this moment, so a model must be set or ID assigned before
            ' the first read; for example, a model with ID 12 fetches the address for site 12.
            m_OutreachOrganizationSitePhysicalAddress = Tormevo.Model.DataServicesFactory.GetInventoryDataservice.GetOutreachOrganizationSitePhysicalAddress(Me.ID)
         End If
         Return m_OutreachOrganizationSitePhysicalAddress
      End Get
      Set(ByVal value As Tormevo.Model.Address)
         m_OutreachOrganizationSitePhysicalAddress = value
      End Set
   End Property

   ''' <summary>
   ''' Nullable, so an unanswered choice stays distinct from False.
   ''' </summary>
   Public Property IsMailAddressDifferent As Boolean?
      Get
         Return Me.m_IsMailAddressDifferent
      End Get
      Set(ByVal value As Boolean?)
         Me.m_IsMailAddressDifferent = value
      End Set
   End Property
   ''' <summary>
   ''' The id fields are nullable, so a missing mailing address, phone or fax is Nothing rather than
   ''' 0.
   ''' </summary>
   Public Property MailingAddressID As Integer?
      Get
         Return Me.m_MailingAddressID
      End Get
      Set(ByVal value As Integer?)
         Me.m_MailingAddressID = value
      End Set
   End Property
   Public Property TelephoneNumberID As Integer?
      Get
         Return Me.m_TelephoneNumberID
      End Get
      Set(ByVal value As Integer?)
         Me.m_TelephoneNumberID = value
      End Set
   End Property
   Public Property FaxNumberID As Integer?
      Get
         Return Me.m_FaxNumberID
      End Get
      Set(ByVal value As Integer?)
         Me.m_FaxNumberID = value
      End Set
   End Property
   Public Property EmailAddress As String
      Get
         Return Me.m_EmailAddress
      End Get
      Set(ByVal value As String)
         Me.m_EmailAddress = value
      End Set
   End Property
   Public Property WebsiteURL As String
      Get
         Return Me.m_WebsiteURL
      End Get
      Set(ByVal value As String)
         Me.m_WebsiteURL = value
      End Set
   End Property

   Public Property MailAddress As Tormevo.Model.Address
      Get
         Return Me.m_MailAddress
      End Get
      Set(ByVal value As Tormevo.Model.Address)
         Me.m_MailAddress = value
      End Set
   End Property
   Public Property FaxNumber As String
      Get
         Return Me.m_FaxNumber
      End Get
      Set(ByVal value As String)
         Me.m_FaxNumber = value
      End Set
   End Property
   Public Property TelephoneNumber As String
      Get
         Return Me.m_TelephoneNumber
      End Get
      Set(ByVal value As String)
         Me.m_TelephoneNumber = value
      End Set
   End Property
   ''' <summary>
   ''' Overridable, so derived types can change how the hours list is supplied; it starts as Nothing
   ''' because no constructor sets it.
   ''' </summary>
   Public Overridable Property OutreachOrganizationHoursOfOperations As List(Of Tormevo.Model.OutreachOrganizationHoursOfOperation)
      Get
         Return Me.m_OutreachOrganizationHoursOfOperations
      End Get
      Set(ByVal value As List(Of Tormevo.Model.OutreachOrganizationHoursOfOperation))
         Me.m_OutreachOrganizationHoursOfOperations = value
      End Set
   End Property
#End Region
   ''' <summary>
   ''' The setter swaps the whole list without notification, so a bound view will not see a replaced
   ''' list.
   ''' </summary>
   Public Property OutreachOrganizationContactPersons As List(Of OutreachOrganizationContactPerson)
      Get
         Return Me.m_OutreachOrganizationContactPersons
      End Get
      Set(value As List(Of OutreachOrganizationContactPerson))
         Me.m_OutreachOrganizationContactPersons = value

      End Set
   End Property

End Class
