' Backs a close-case-file popup where the user picks a final assessment from the configured list,
' may enter comments, and then saves or cancels. Save clears earlier validation errors and
' requires an assessment. It then shortens the comments to fit storage, marks the page clean,
' hides the popup and raises SaveButtonPressed with no arguments, so handlers read the selection
' and comments from this object. Cancel skips validation, runs the same closing steps and raises
' CancelButtonPressed.
Imports Tormevo.Clinic.ViewModel.Lookup

Public Class CaseFileClose
    Inherits ViewModelBase


#Region "Constructor"
    Public Sub New()

    End Sub
#End Region


#Region "Properties"
    Private m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    ''' <summary>
    ''' The list is taken from ConfigurationVM when the instance is created; the setter raises no
    ''' change notification, so assigning a new list later does not refresh a bound view.
    ''' </summary>
    Private m_CaseFileFinalAssessments As IList(Of Lookup.CaseFileFinalAssessment) = ConfigurationVM.CaseFileFinalAssessments
    Public Property CaseFileFinalAssessments As IList(Of Lookup.CaseFileFinalAssessment)
        Get
            Return m_CaseFileFinalAssessments
        End Get
        Set(ByVal value As IList(Of Lookup.CaseFileFinalAssessment))
            m_CaseFileFinalAssessments = value
        End Set
    End Property

    Private m_CaseFileFinalAssessment As Lookup.CaseFileFinalAssessment
    Public Property CaseFileFinalAssessment As Lookup.CaseFileFinalAssessment
        Get
            Return m_CaseFileFinalAssessment
        End Get
        Set(value As Lookup.CaseFileFinalAssessment)
            m_CaseFileFinalAssessment = value
            ' Choosing an assessment marks the page dirty, while editing Comments does not.
            Me.PageIsDirty = True
            RaisePropertyChanged("CaseFileFinalAssessment")
        End Set
    End Property

    Private m_Comments As String
    Public Property Comments As String
        Get
            Return Me.m_Comments
        End Get

        Set(value As String)
            Me.m_Comments = value
            RaisePropertyChanged("Comments")
        End Set
    End Property
#End Region

#Region "Events"
    Public Event SaveButtonPressed()
    Public Event CancelButtonPressed()

#End Region

#Region "Commands"

#Region "BPSave"
    Public ReadOnly Property BPSaveCommand As System.Windows.Input.ICommand
        Get
            ' A new RelayCommand is built on every read of this property.
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property
#End Region

#Region "BPCancel"
    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region
#End Region

#Region "Command Events"


    Private Sub OnSave(ByVal NavigateTo As Object)
        ' Clearing first means ValidateCheck sees only the errors it adds itself, so a stale error
        ' cannot block a later valid save.
        ClearAllValidationErrors()

        If ValidateCheck() Then

            ''make sure we don't overrun database field length.
            ''needs to match MaxLength property of TextBox in CaseFileClose.xaml
            If Comments IsNot Nothing Then
                ' For example, a 300-character entry is reassigned as its first 250 characters,
                ' raising a Comments change before the save event, so handlers see the shortened
                ' text.
                If Comments.Length > 250 Then
                    Comments = Comments.Left(250)
                End If
            End If

            ''change page from dirty, hide popup, then raise save return event
            PageIsDirty = False
            Me.ShowPopup = False
            RaiseEvent SaveButtonPressed()
        Else
            ' On failure the popup stays open and no event is raised.
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    Private Sub OnCancel(ByVal NavigateTo As Object)
        ' Closes without confirmation, discarding the selection, then raises the cancel event.
        PageIsDirty = False
        Me.ShowPopup = False
        RaiseEvent CancelButtonPressed()
    End Sub

    Private Function ValidateCheck() As Boolean
        If CaseFileFinalAssessment Is Nothing Then AddValidationError("Close Case File", StringTable.CaseFile.ValidationErrorMessages.AssessmentRequired, MessageType.Erratum)

        ' True only when the error list is empty, which after the clear in OnSave means an
        ' assessment was chosen.
        If ValidationErrors.Count = 0 Then Return True Else Return False
    End Function
#End Region

End Class
