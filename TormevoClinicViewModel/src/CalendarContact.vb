' Holds one calendar attendee's contact details for data binding. Each property setter stores the
' value and then raises PropertyChanged with that property's name, so a bound view refreshes. Name
' is derived from the first and last name. Address is created lazily the first time it is read.
' Clone builds a separate instance and gives it its own copy of the address.
Imports System
Imports System.ComponentModel
Imports Microsoft.Practices.Composite.Presentation.Commands
Imports Tormevo.Framework.Model.MetaData
Imports Tormevo.Framework.Model
Imports Tormevo.Data.Services
Imports Tormevo.Framework.ServiceModel
Imports Tormevo.Framework.Service.Client
Imports Tormevo.Model


Public Class CalendarContact
    Implements INotifyPropertyChanged
    Implements ICloneable
    Private m_ID As Integer
    Private m_FirstName As String = String.Empty
    Private m_LastName As String = String.Empty
    Private m_PhoneNumber As String = String.Empty
    Private m_Address As Address
    Private m_Email As String = String.Empty
    ''' <summary>
    ''' Until it is set, a new contact is classed as Other, and its text fields start empty rather
    ''' than Nothing.
    ''' </summary>
    Private m_AttendeeType As CalendarContactType = CalendarContactType.Other

    Public Property AttendeeType() As CalendarContactType
        Get
            Return m_AttendeeType
        End Get
        Set(ByVal value As CalendarContactType)
            m_AttendeeType = value
            RaisePropertyChanged("AttendeeType")
        End Set
    End Property

    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
            RaisePropertyChanged("ID")
        End Set
    End Property
    Public Property FirstName() As String
        Get
            Return m_FirstName
        End Get
        Set(ByVal value As String)
            m_FirstName = value
            RaisePropertyChanged("FirstName")
        End Set
    End Property
    Public Property LastName() As String
        Get
            Return m_LastName
        End Get
        Set(ByVal value As String)
            m_LastName = value
            RaisePropertyChanged("LastName")
        End Set
    End Property
    Public Property PhoneNumber() As String
        Get
            Return m_PhoneNumber
        End Get
        Set(ByVal value As String)
            m_PhoneNumber = value
            RaisePropertyChanged("PhoneNumber")
        End Set
    End Property
    ''' <summary>
    ''' The getter never returns Nothing. On the first read it stores a new empty Address without
    ''' raising PropertyChanged, so code that reads Address can use it without a null check.
    ''' </summary>
    Public Property Address As Address
        Get
            If m_Address Is Nothing Then
                m_Address = New Address
            End If
            Return m_Address
        End Get
        Set(ByVal value As Address)
            m_Address = value
            RaisePropertyChanged("Address")
        End Set
    End Property
    Public Property Email As String
        Get
            Return m_Email
        End Get
        Set(ByVal value As String)
            m_Email = value
            RaisePropertyChanged("Email")
        End Set
    End Property
    ''' <summary>
    ''' Name is computed on each read and raises no event of its own. Changing FirstName or LastName
    ''' raises only that property's name. An empty last name still keeps the separator, so "Ann" and
    ''' "" give "Ann ".
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            Return m_FirstName & " " & m_LastName
        End Get
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' The ParamArray lets one call announce several properties. Each name becomes its own event,
    ''' raised in the order given.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal ParamArray PropertyNames As String())
        For Each Name As String In PropertyNames
            OnPropertyChanged(New PropertyChangedEventArgs(Name))
        Next
    End Sub

    ''' <summary>
    ''' Protected so that subclasses can raise events with their own arguments. RaiseEvent does
    ''' nothing when no handler is attached.
    ''' </summary>
    Protected Sub OnPropertyChanged(ByVal args As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, args)
    End Sub


    ''' <summary>
    ''' The copy is filled through the public setters, so it raises events, but nothing is
    ''' subscribed to it yet. The address is copied through the Address getter, so a contact with no
    ''' address yields a clone holding a fresh empty one.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim clinicCalendarContact As New CalendarContact
        clinicCalendarContact.ID = ID
        clinicCalendarContact.FirstName = FirstName
        clinicCalendarContact.LastName = LastName
        clinicCalendarContact.AttendeeType = AttendeeType
        clinicCalendarContact.PhoneNumber = PhoneNumber
        clinicCalendarContact.Address = DirectCast(Address.Clone(), Address)
        clinicCalendarContact.Email = Email
        Return clinicCalendarContact
    End Function


End Class
