' Holds one vendor's details for a mass vendor communication: identity, grouping fields, email and
' postal addresses, contact names, and a string dictionary for extra data. Each vendor carries two
' flags, Email and Print. Setting either flag raises a property change and the
' VendorSelectionChanged event, so whatever owns a list of these items can react whenever a vendor
' is picked or unpicked for a delivery method. Every other property is a plain stored value and
' raises no change notification.
Imports Tormevo.Framework
Imports Tormevo.Model

Public Class MassVendorCommunicationItem
    Inherits ViewModelBase

#Region "Declarations"

    Private m_ID As Integer
    Private m_Name As String
    Private m_Parent As String
    Private m_GeographicArea As String
    Private m_StoreType As String
    Private m_PeerGroup As String
    Private m_LocalAgency As String
    Private m_VendorStatus As String
    Private m_Email As Boolean
    Private m_EmailEnabled As Boolean
    Private m_EmailAddress As String
    Private m_ParentEmailAddress As String
    Private m_Print As Boolean
    Private m_CommunicationPreference As String
    Private m_ParentAddress As Address
    Private m_Address As Address
    Private m_Attn As String
    ''' <summary>
    ''' Starts as an empty dictionary, so callers can add entries straight away without creating
    ''' one. The DataDictionary setter can replace it with another dictionary, or with Nothing.
    ''' </summary>
    Private m_DataDictionary As New Dictionary(Of String, String)
    Private m_WicID As String
    Private m_ContactTitle As String
    Private m_ContactFirstName As String
    Private m_ContactLastName As String

    ''' <summary>
    ''' Raised only by the Email and Print setters, and always after their PropertyChanged, so a
    ''' handler that runs on this event already sees the new flag value.
    ''' </summary>
    Public Event VendorSelectionChanged()


#End Region

#Region "Properties"

    ''' <summary>
    ''' The Vendor's ID
    ''' </summary>
    Public Property ID() As Integer
        Set(value As Integer)
            m_ID = value
        End Set
        Get
            Return m_ID
        End Get
    End Property

    ''' <summary>
    ''' The Vendor's WIC ID
    ''' </summary>
    Public Property WicID() As String
        Set(value As String)
            m_WicID = value
        End Set
        Get
            Return m_WicID
        End Get
    End Property

    Public Property Name() As String
        Set(value As String)
            m_Name = value
        End Set
        Get
            Return m_Name
        End Get
    End Property

    Public Property Parent() As String
        Set(value As String)
            m_Parent = value
        End Set
        Get
            Return m_Parent
        End Get
    End Property

    Public Property CommunicationPreference() As String
        Set(value As String)
            m_CommunicationPreference = value
        End Set
        Get
            Return m_CommunicationPreference
        End Get
    End Property

    Public Property GeographicArea() As String
        Set(value As String)
            m_GeographicArea = value
        End Set
        Get
            Return m_GeographicArea
        End Get
    End Property

    Public Property StoreType() As String
        Set(value As String)
            m_StoreType = value
        End Set
        Get
            Return m_StoreType
        End Get
    End Property

    Public Property PeerGroup() As String
        Set(value As String)
            m_PeerGroup = value
        End Set
        Get
            Return m_PeerGroup
        End Get
    End Property

    Public Property LocalAgency() As String
        Set(value As String)
            m_LocalAgency = value
        End Set
        Get
            Return m_LocalAgency
        End Get
    End Property

    Public Property VendorStatus() As String
        Set(value As String)
            m_VendorStatus = value
        End Set
        Get
            Return m_VendorStatus
        End Get
    End Property

    ''' <summary>
    ''' Raises both notifications on every assignment, even when the value does not change. If a
    ''' loop sets Email = True on 40 items, the event fires 40 times.
    ''' </summary>
    Public Property Email() As Boolean
        Set(ByVal value As Boolean)
            m_Email = value
            RaisePropertyChanged("Email")
            RaiseEvent VendorSelectionChanged()
        End Set
        Get
            Return m_Email
        End Get
    End Property

    ''' <summary>
    ''' Unlike Email, this setter raises no PropertyChanged. A view bound to EmailEnabled only sees
    ''' the value that is present when it reads the property.
    ''' </summary>
    Public Property EmailEnabled() As Boolean
        Set(ByVal value As Boolean)
            m_EmailEnabled = value
        End Set
        Get
            Return m_EmailEnabled
        End Get
    End Property

    Public Property EmailAddress() As String
        Set(ByVal value As String)
            m_EmailAddress = value
        End Set
        Get
            Return m_EmailAddress
        End Get
    End Property

    ''' <summary>
    ''' Kept apart from EmailAddress, so the vendor's own address and its parent's address can both
    ''' be carried.
    ''' </summary>
    Public Property ParentEmailAddress() As String
        Set(ByVal value As String)
            m_ParentEmailAddress = value
        End Set
        Get
            Return m_ParentEmailAddress
        End Get
    End Property

    ''' <summary>
    ''' ParentAddress and Address hold Address model objects, not strings, and are stored as given
    ''' with no notification.
    ''' </summary>
    Public Property ParentAddress() As Address
        Set(ByVal value As Address)
            m_ParentAddress = value
        End Set
        Get
            Return m_ParentAddress
        End Get
    End Property

    Public Property Address() As Address
        Set(ByVal value As Address)
            m_Address = value
        End Set
        Get
            Return m_Address
        End Get
    End Property

    Public Property Attn() As String
        Set(ByVal value As String)
            m_Attn = value
        End Set
        Get
            Return m_Attn
        End Get
    End Property

    ''' <summary>
    ''' Works like Email: it stores the value, raises PropertyChanged("Print"), then raises
    ''' VendorSelectionChanged on every assignment.
    ''' </summary>
    Public Property Print() As Boolean
        Set(ByVal value As Boolean)
            m_Print = value
            RaisePropertyChanged("Print")
            RaiseEvent VendorSelectionChanged()
        End Set
        Get
            Return m_Print
        End Get
    End Property

    ''' <summary>
    ''' Hands out the live dictionary, not a copy, so changes a caller makes through this getter are
    ''' seen by anyone else holding the item.
    ''' </summary>
    Public Property DataDictionary() As Dictionary(Of String, String)
        Set(ByVal value As Dictionary(Of String, String))
            m_DataDictionary = value
        End Set
        Get
            Return m_DataDictionary
        End Get
    End Property

    ''' <summary>
    ''' The vendor contact's title
    ''' </summary>
    Public Property ContactTitle() As String
        Set(value As String)
            m_ContactTitle = value
        End Set
        Get
            Return m_ContactTitle
        End Get
    End Property

    ''' <summary>
    ''' The vendor contact's first name
    ''' </summary>
    Public Property ContactFirstName() As String
        Set(value As String)
            m_ContactFirstName = value
        End Set
        Get
            Return m_ContactFirstName
        End Get
    End Property

    ''' <summary>
    ''' The vendor contact's last name
    ''' </summary>
    Public Property ContactLastName() As String
        Set(value As String)
            m_ContactLastName = value
        End Set
        Get
            Return m_ContactLastName
        End Get
    End Property

#End Region

End Class
