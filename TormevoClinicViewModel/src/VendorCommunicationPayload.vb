' Carries everything needed to send one communication to one vendor: template, subject, addresses,
' data dictionary and attachments. Sending is handed to a VendorCommunicationType strategy.
' SendCommunciation passes the whole payload to CommunicationType.SendCommunication. The email
' subclass calls the model's email routine with the address fields, and the print subclass calls
' the print routine without them.
Imports Tormevo.Framework
Imports Tormevo.Model

Public Class VendorCommunicationPayload
    Inherits ViewModelBase

#Region "Declarations"

    ''' <summary>
    ''' Picks how the payload is sent, and must be set before SendCommunciation is called.
    ''' </summary>
    Private _CommunicationType As VendorCommunicationType
    Private m_FromEmailAddress As String
    Private m_Template As VendorCommunicationTemplate
    Private m_VendorID As Integer
    Private m_DeliveryType As CommunicationDeliveryType
    Private m_WicID As String
    Private m_Name As String
    ''' <summary>
    ''' This address is a single string, unlike the Address objects on MassVendorCommunicationItem.
    ''' </summary>
    Private m_Address As String
    Private m_DataDictionary As Dictionary(Of String, String)
    Private m_Print As Boolean
    Private m_Status As String
    Private m_Subject As String
    Private m_Attachments As Dictionary(Of String, Byte())

#End Region

#Region "Properties"

    Public Property CommunicationType() As VendorCommunicationType
        Set(value As VendorCommunicationType)
            _CommunicationType = value
        End Set
        Get
            Return _CommunicationType
        End Get
    End Property

    Public Property FromEmailAddress() As String
        Set(value As String)
            m_FromEmailAddress = value
        End Set
        Get
            Return m_FromEmailAddress
        End Get
    End Property

    Public Property Template() As VendorCommunicationTemplate
        Set(value As VendorCommunicationTemplate)
            m_Template = value
        End Set
        Get
            Return m_Template
        End Get
    End Property

    Public Property VendorID() As Integer
        Set(value As Integer)
            m_VendorID = value
        End Set
        Get
            Return m_VendorID
        End Get
    End Property

    Public Property DeliveryType() As CommunicationDeliveryType
        Set(value As CommunicationDeliveryType)
            m_DeliveryType = value
        End Set
        Get
            Return m_DeliveryType
        End Get
    End Property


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

    Public Property Address() As String
        Set(value As String)
            m_Address = value
        End Set
        Get
            Return m_Address
        End Get
    End Property

    Public Property DataDictionary() As Dictionary(Of String, String)
        Set(value As Dictionary(Of String, String))
            m_DataDictionary = value
        End Set
        Get
            Return m_DataDictionary
        End Get
    End Property

    ''' <summary>
    ''' Print is the only property in this class that raises PropertyChanged.
    ''' </summary>
    Public Property Print() As Boolean
        Set(ByVal value As Boolean)
            m_Print = value
            RaisePropertyChanged("Print")
        End Set
        Get
            Return m_Print
        End Get
    End Property

    Public Property Status() As String
        Set(ByVal value As String)
            m_Status = value
        End Set
        Get
            Return m_Status
        End Get
    End Property

    Public Property Subject() As String
        Set(value As String)
            m_Subject = value
        End Set
        Get
            Return m_Subject
        End Get
    End Property

    Public Property Attachments() As Dictionary(Of String, Byte())
        Set(value As Dictionary(Of String, Byte()))
            m_Attachments = value
        End Set
        Get
            ' The dictionary is created on first read, so the getter never returns Nothing even
            ' after the setter was given Nothing.
            If m_Attachments Is Nothing Then
                m_Attachments = New Dictionary(Of String, Byte())
            End If

            Return m_Attachments
        End Get
    End Property

    ''' <summary>
    ''' Passes Me to the strategy, so the strategy reads whatever template, subject and addresses
    ''' are set at that moment. A CommunicationType of Nothing raises NullReferenceException here.
    ''' </summary>
    Public Function SendCommunciation() As Boolean
        Return CommunicationType.SendCommunication(Me)
    End Function

#End Region

End Class

Public Class VendorCommunicationType

    ''' <summary>
    ''' The base method has no body, so VB returns the Boolean default, False, unless a subclass
    ''' overrides it.
    ''' </summary>
    Public Overridable Function SendCommunication(ByVal VendorPayLoad As VendorCommunicationPayload) As Boolean
    End Function

End Class

Public Class EmailVendorCommunicationType
    Inherits VendorCommunicationType
    Public Overrides Function SendCommunication(ByVal VendorPayLoad As VendorCommunicationPayload) As Boolean
        ' Passes the payload's Address string and FromEmailAddress along with the template and
        ' subject.
        Return Model.VendorCommunication.EmailVendorCommunication(VendorPayLoad.Template, VendorPayLoad, VendorPayLoad.Subject, VendorPayLoad.Address, VendorPayLoad.FromEmailAddress, True)
    End Function
End Class

Public Class PrintVendorCommunicationType
    Inherits VendorCommunicationType
    Public Overrides Function SendCommunication(ByVal Payload As VendorCommunicationPayload) As Boolean
        ' Only the template, payload and subject are passed. The address and sender fields are not
        ' used on this path.
        Return Model.VendorCommunication.PrintVendorCommunication(Payload.Template, Payload, Payload.Subject, True)
    End Function
End Class
