' Backs a confirmation popup that takes one entry off the waiting list or caseload restriction and
' requires a removal reason. The constructor stores the entry's ID and name, picks the prompt
' suffix and copies the active reasons. Remove checks that a reason is selected; if one is, it
' raises the Remove event with the ID and reason for the owner to act on, then hides the popup.
' Cancel only hides it.
Imports System.Windows.Input
Imports System.Collections.ObjectModel
Imports Tormevo.Model
Imports Tormevo.Model.Model

Public Class WaitListRemove
    Inherits ViewModelBase

    Private m_Name As String
    Private m_ScreenName As String
    Private m_ShowPopup As Boolean
    Private m_RemovalReasons As ReadOnlyCollection(Of Model.Lookup.WaitListRemovalReason)
    Private m_SelectedRemovalReason As Model.Lookup.WaitListRemovalReason

    ''' <summary>
    ''' Subscribers get the ID passed to the constructor and the chosen reason; the event is raised
    ''' only after validation passes.
    ''' </summary>
    Public Event Remove(ID As Integer, reason As Model.Lookup.WaitListRemovalReason)
    Private Property ID As Integer

    Public ReadOnly Property Name() As String
        Get
            Return m_Name
        End Get
    End Property

    Public ReadOnly Property RemovalReasons() As ReadOnlyCollection(Of Model.Lookup.WaitListRemovalReason)
        Get
            Return m_RemovalReasons
        End Get
    End Property

    Public Property SelectedRemovalReason() As Model.Lookup.WaitListRemovalReason
        Get
            Return m_SelectedRemovalReason
        End Get
        Set(value As Model.Lookup.WaitListRemovalReason)
            m_SelectedRemovalReason = value
            ' Validating on every change updates the error summary right away.
            Validate("SelectedRemovalReason")
            RaisePropertyChanged("SelectedRemovalReason")
        End Set
    End Property

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public ReadOnly Property ScreenName() As String
        Get
            Return m_ScreenName
        End Get
    End Property

    Public Sub New(ID As Integer, name As String, IsWaitList As Boolean)
        Me.ID = ID
        m_Name = name
        If IsWaitList Then
            ' The suffix follows the name in the prompt and ends the question.
            m_ScreenName = " from the Waiting List?"
        Else
            m_ScreenName = " from the Caseload Restriction?"
        End If
        ' Only active reasons, ordered by DisplayOrder, are copied into a read-only list once, at
        ' construction.
        m_RemovalReasons = New ReadOnlyCollection(Of Model.Lookup.WaitListRemovalReason)((From _Reason In Tormevo.Model.Configuration.Current.WaitListRemovalReasons
                                                            Where _Reason.IsActive
                                                            Order By _Reason.DisplayOrder).ToList())
    End Sub

    Public Sub OnRemove(o As Object)
        CheckPreSaveValidation()
        If IsValid Then
            ' The owner does the removal; this class only reports the choice and closes.
            RaiseEvent Remove(Me.ID, Me.SelectedRemovalReason)
            ShowPopup = False
        Else
            ' When validation fails, the popup stays open and the error summary popup is shown.
            ShowValidationErrorSummaryPopup = True
        End If
    End Sub

    Public Sub OnCancel(o As Object)
        ShowPopup = False
    End Sub


    Public ReadOnly Property RemoveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnRemove)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public Overrides Sub CheckPreSaveValidation()
        ' Skips the check if the setter has already validated; if no reason was ever picked, the
        ' check runs here so Remove still catches it.
        If Not HasBeenValidated("SelectedRemovalReason") Then
            Validate("SelectedRemovalReason")
        End If
    End Sub

    Private Sub Validate(PropertyName As String)
        ClearValidationErrors(PropertyName)
        IsValidationErrorSummaryVisible = False

        Select Case PropertyName
            Case "SelectedRemovalReason"
                If SelectedRemovalReason Is Nothing Then
                    AddValidationError(PropertyName, StringTable.CaseLoad.CallList.ValidationErrorMessages.CaseloadRestrictionReasonRequired, MessageType.Erratum)
                End If
        End Select

        ' Count is an Integer that converts to Boolean, so any error left (non-zero) shows the
        ' summary.
        If ValidationErrors.Count Then
            IsValidationErrorSummaryVisible = True
        Else
            IsValidationErrorSummaryVisible = False
        End If
    End Sub

End Class
