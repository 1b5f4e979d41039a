' Backs a confirmation popup for putting a list of appointments on the pending list, where the
' user must pick a reason from the configured reasons. The add command re-validates the reason and
' raises AddPendingList only when no validation error remains. The cancel command raises the hide
' event without any check.
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Lookup

Public Class PendingListAppointmentsConfirmation
    Inherits ViewModelBase

#Region "Events"

    Public Event AddPendingList()

    Public Event HideManagePendingListAppointmentsConfirmation()

#End Region

#Region "Private attributes"

    ''' <summary>
    ''' The constructor's list reference is stored as given, not copied, with no null check.
    ''' </summary>
    Private m_Appointments As List(Of Appointment)

    Private m_PendingListAddedReason As PendingListAddedReason
    Private m_ShowPopup As Boolean

#End Region

#Region "Constructor(s)"

    Public Sub New(_Appointments As List(Of Appointment))
        MyBase.New()
        m_Appointments = _Appointments
    End Sub

#End Region

#Region "Public properties"


    Public ReadOnly Property Appointments() As List(Of Appointment)
        Get
            Return Me.m_Appointments
        End Get
    End Property


    Public Property PendingListAddedReason As PendingListAddedReason
        Get
            Return m_PendingListAddedReason
        End Get
        Set(value As PendingListAddedReason)
            m_PendingListAddedReason = value

            ' Every assignment re-runs this check: Nothing adds an error under the property name,
            ' and any other value clears errors under that key.
            If m_PendingListAddedReason Is Nothing Then
                Me.AddValidationError("PendingListAddedReason",
                                      "Please select a reason.",
                                      MessageType.Erratum)
            Else
                Me.ClearValidationErrors("PendingListAddedReason")
            End If

            Me.RaisePropertyChanged("PendingListAddedReason")
        End Set
    End Property

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            Me.RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public ReadOnly Property PendingListAddedReasons() As IList(Of PendingListAddedReason)
        Get
            ' Read from the shared configuration on every access, not cached here.
            Return ConfigurationVM.PendingListAddedReasons
        End Get
    End Property

#End Region

#Region "Commands"

    Public ReadOnly Property AddPendingListCommand() As System.Windows.Input.ICommand
        Get
            ' A new RelayCommand is built each time this property is read.
            Return New RelayCommand(AddressOf Me.OnAddPendingList)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf Me.OnClose)
        End Get
    End Property

#End Region

#Region "Event handlers"

    Private Sub OnAddPendingList(ByVal arg As Object)
        Me.Validate()

        ' IsValid reflects the errors that Validate has just rebuilt.
        If Me.IsValid Then
            RaiseEvent AddPendingList()
        End If
    End Sub

    Private Sub OnClose(ByVal arg As Object)
        RaiseEvent HideManagePendingListAppointmentsConfirmation()
    End Sub


#End Region

#Region "Private methods"

    Private Sub Validate()
        Me.ClearAllValidationErrors()

        ' This self-assignment re-runs the setter's check after all errors were cleared. For
        ' example, if the user presses add without choosing a reason, the value is still Nothing,
        ' so the error is added, IsValid is false and AddPendingList is not raised.
        Me.PendingListAddedReason = Me.PendingListAddedReason
    End Sub

#End Region

End Class
