' Provides a grid row for one clinic in a data-sync check-out list. The constructor copies the
' clinic's agency ID and checkoutable flag. For a clinic that is already checked out, it also
' disables check-out, ticks the row and asks the data-sync service who checked it out and when.
' The other properties read either the clinic or those captured values. Only IsChecked and
' CanCheckOut can be set, and both raise change notifications.
Imports Tormevo.Model

Public Class DataSyncClinicGridItem
    Inherits ViewModelBase

#Region "Private Properties"
    Private m_Clinic As Tormevo.Model.Clinic
    Private m_CheckOutable As Boolean
    Private m_LocalAgencyID As Integer
    ' private members to add event change for check box and bind it to can checkouteble property
    Private m_IsChecked As Boolean
    Private m_CanCheckOut As Boolean
    Private m_Location As String

    ''' <summary>
    ''' Both stay String.Empty unless the clinic was checked out when the row was built.
    ''' </summary>
    Private m_CheckedOutDate As String
    Private m_CheckedOutBy As String
#End Region
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="Clinic"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Clinic As Tormevo.Model.Clinic)
        Me.m_Clinic = Clinic
        Me.m_IsChecked = False
        ' Goes through the property and so raises CanCheckOut. m_IsChecked is set on the field
        ' directly, with no notification.
        Me.CanCheckOut = True
        Me.m_LocalAgencyID = Clinic.LocalAgencyID
        Me.m_CheckOutable = Clinic.Checkoutable
        Me.m_CheckedOutBy = String.Empty
        Me.m_CheckedOutDate = String.Empty
        ' Bind Checked By and time
        If (Me.m_Clinic.IsCheckedOut) Then
            Me.CanCheckOut = False
            Me.m_IsChecked = True
            ' One service call is made for each checked-out clinic row as it is constructed.
            ' Username and CheckoutDate are copied as text and are not refreshed later.
            Dim service As Model.IDataSyncDataService = Model.DataServicesFactory.GetDataSyncDataservice()
            Dim checkOutInfo As New Tormevo.Framework.DataSyncCheckOutInfo()
            checkOutInfo = service.GetCheckOutInfo(Me.m_Clinic.ID)
            Me.m_CheckedOutBy = checkOutInfo.Username
            Me.m_CheckedOutDate = checkOutInfo.CheckoutDate.ToString()
        End If
    End Sub
#Region "Public Properties"
    ''' <summary>
    ''' Returns if the clinic is checkoutable
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CheckOutable As Boolean
        Get
            Return m_CheckOutable
        End Get
    End Property

    ''' <summary>
    ''' LocalAgencyID
    ''' </summary>
    Public ReadOnly Property LocalAgencyID As Integer
        Get
            Return m_LocalAgencyID
        End Get
    End Property

    ''' <summary>
    ''' ClinicID
    ''' </summary>
    Public ReadOnly Property ClinicID() As Int32
        Get
            ' ClinicID and Clinic read the wrapped model on each access. Clinic returns the
            ' clinic's name, not the model.
            Return m_Clinic.ID
        End Get
    End Property
    ''' <summary>
    ''' CheckedOutDateTime
    ''' </summary>
    Public ReadOnly Property CheckedOutDate As String
        Get
            Return m_CheckedOutDate
        End Get
    End Property
    ''' <summary>
    ''' CheckedOutBy
    ''' </summary>
    Public ReadOnly Property CheckedOutBy() As String
        Get
            Return m_CheckedOutBy
        End Get
    End Property

    ''' <summary>
    ''' Return true / false
    ''' </summary>
    Public Property IsChecked As Boolean
        Get
            Return m_IsChecked
        End Get
        Set(value As Boolean)
            m_IsChecked = value
            RaisePropertyChanged("IsChecked")
        End Set
    End Property

    ''' <summary>
    ''' Return true / false
    ''' </summary>
    Public Property CanCheckOut As Boolean
        Get
            Return m_CanCheckOut
        End Get
        Set(value As Boolean)
            m_CanCheckOut = value
            RaisePropertyChanged("CanCheckOut")
        End Set
    End Property


    ''' <summary>
    ''' Clinic
    ''' </summary>
    Public ReadOnly Property Clinic() As String
        Get
            Return m_Clinic.ClinicName
        End Get
    End Property
    ''' <summary>
    ''' Location Addresss
    ''' </summary>
    Public ReadOnly Property Location() As String
        Get
            ' Formats the current physical address as one line, using the state's Name, so State
            ' must be set whenever an address exists. With no address the text "NULL" is returned
            ' instead of Nothing.
            If m_Clinic.CurrentPhysicalAddress IsNot Nothing Then
                Dim addressFormat As New Framework.Formatting.AddressFormat(m_Clinic.CurrentPhysicalAddress.StreetAddress1, m_Clinic.CurrentPhysicalAddress.StreetAddress2, m_Clinic.CurrentPhysicalAddress.City, m_Clinic.CurrentPhysicalAddress.State.Name, m_Clinic.CurrentPhysicalAddress.ZipCode)
                Return addressFormat.FormatSingleLineForText
            Else
                Return "NULL"
            End If
        End Get
    End Property
#End Region


End Class
