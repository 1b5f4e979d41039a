' Backs a popup for writing one telehealth message. Send rejects blank text, raises
' NewTelehealthCommMessage with the text and hides the popup by setting ShowPopup to False; Cancel
' only hides it.
Imports Tormevo.Common
Imports Tormevo.Framework.ViewModel
Imports Tormevo.Model

Public Class TelehealthPortalNewMessagePopup
	Inherits ViewModelBase

	Private m_ShowPopup As Boolean

	Public Event NewTelehealthCommMessage(NewMessage As String)

	Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
		Get
			Return New RelayCommand(AddressOf OnCancel)
		End Get
	End Property

	Public ReadOnly Property SendMessageCommand As System.Windows.Input.ICommand
		Get
			Return New RelayCommand(AddressOf OnSave, Function() Not PageIsReadOnly)
		End Get
	End Property


	Public Property FamilyID As Integer
	Public Property IndividualID As Integer
	Public Property ViewDocumentSelected As String
	Public Property IsSaveEnabled As Boolean = True
	Public Property NewMessage As String

	Public Property ShowPopup As Boolean
		Get
			Return m_ShowPopup
		End Get
		Set(value As Boolean)
			m_ShowPopup = value
			RaisePropertyChanged("ShowPopup")
		End Set
	End Property

#Region "Methods"

	Public Sub New()
        MyBase.New()
        Me.MessageBoxVM = New MessageBoxVM()
        Me.PageIsDirty = False

    End Sub

	Private Sub OnSave(ByVal param As Object)
		Me.ClearAllValidationErrors()

		' Blank or whitespace-only text adds an error on NewMessage and shows the summary, then
		' returns with no event raised and the popup still open.
		If String.IsNullOrWhiteSpace(Me.NewMessage) Then
			Me.AddValidationError("NewMessage", "Message Required", MessageType.Erratum)
			RaisePropertyChanged("NewMessage")
			Me.IsValidationErrorSummaryVisible = True
			Return
        End If

		' The event is raised before closing, so handlers run while ShowPopup is still True.
		RaiseEvent NewTelehealthCommMessage(Me.NewMessage)
		'close pop up
		OnCancel(Nothing)
	End Sub

    Private Sub OnCancel(ByVal Obj As Object)
        ClosePopup()

    End Sub

    Private Sub ClosePopup()
        ShowPopup = False
    End Sub
#End Region

End Class
