''' <summary>
''' Popup for selecting a PriceAnalysisException.
''' </summary>
Public Class VendorPriceSurveyExceptionReasonPopup
    Inherits ViewModelBase

#Region " Events "

    ''' <summary>
    ''' Raised by CancelConfirmation after the popup has been hidden and its errors and dirty flag
    ''' reset.
    ''' </summary>
    Event CancelButtonPressed()
    ''' <summary>
    ''' Raised by OnOk after validation passes and before the popup is hidden, so handlers can still
    ''' read the selection and comment.
    ''' </summary>
    Event OkButtonPressed()

#End Region

#Region " Private Variables "


    Private m_ShowPopup As Boolean
    ''' <summary>
    ''' Rebuilt by PopulatePriceAnalysisExceptionChoiceList from configuration, with an 'Other'
    ''' entry of ID 0 appended last.
    ''' </summary>
    Private m_PriceAnalysisExceptionChoiceList As List(Of PriceAnalysisException)
    Private m_SelectedPriceAnalysisException As PriceAnalysisException
    Private m_PriceAnalysisExceptionComment As String
    Private m_IsEditable As Boolean

#End Region

#Region "Constructor"
    ''' <summary>
    '''  Constructor for the ViewModel
    ''' </summary>
    ''' <param name="SelectedPriceAnalysisExceptionId">May be Nothing if no Exception is selected.</param>
    Public Sub New(SelectedPriceAnalysisExceptionId As Integer?, PriceAnalysisExceptionComment As String, IsEditable As Boolean)
        MyBase.New()
        ' IsEditable must be set before InitializeProperties, because the selection setter reads
        ' it to decide whether to wipe the comment.
        Me.IsEditable = IsEditable
        InitializeProperties(SelectedPriceAnalysisExceptionId, PriceAnalysisExceptionComment)
        ' Runs after initialization so the popup opens with no errors from the setters shown.
        ClearAllValidationErrors()
    End Sub
#End Region

#Region " Commands "

    Public ReadOnly Property OkCommand() As System.Windows.Input.ICommand
        Get
            ' A new command is created on each read and has no CanExecute condition.
            Return New RelayCommand(AddressOf OnOk)
        End Get
    End Property
    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

#Region " Properties "

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    Public Property PriceAnalysisExceptionChoiceList As List(Of PriceAnalysisException)
        Get
            Return m_PriceAnalysisExceptionChoiceList
        End Get
        Set(value As List(Of PriceAnalysisException))
            m_PriceAnalysisExceptionChoiceList = value
            RaisePropertyChanged("PriceAnalysisExceptionChoiceList")
        End Set
    End Property
    Public Property SelectedPriceAnalysisException As PriceAnalysisException
        Get
            Return m_SelectedPriceAnalysisException
        End Get
        Set(value As PriceAnalysisException)
            m_SelectedPriceAnalysisException = value
            ' Clears only this field's errors; the comment's errors are cleared by its own setter
            ' when the comment gets wiped below.
            ClearValidationErrors("SelectedPriceAnalysisException")
            ' Choosing a configured reason clears the comment.
            If IsEditable AndAlso value IsNot Nothing AndAlso value.ID <> 0 Then PriceAnalysisExceptionComment = Nothing
            ' Changing the reason also re-reads IsPriceAnalysisExceptionCommentEnabled.
            RaisePropertyChanged("SelectedPriceAnalysisException", "IsPriceAnalysisExceptionCommentEnabled")
            ' Every selection change marks the page dirty, including the one made during
            ' initialization, which InitializeProperties then resets.
            PageIsDirty = True
        End Set
    End Property
    Public Property PriceAnalysisExceptionComment As String
        Get
            Return m_PriceAnalysisExceptionComment
        End Get
        Set(value As String)
            m_PriceAnalysisExceptionComment = value
            ClearValidationErrors("PriceAnalysisExceptionComment")
            RaisePropertyChanged("PriceAnalysisExceptionComment")
            PageIsDirty = True
        End Set
    End Property
    ''' <summary>
    ''' Example: an editable popup with 'Other' (ID 0) or nothing selected returns True, while a
    ''' configured reason or a non-editable popup returns False.
    ''' </summary>
    Public ReadOnly Property IsPriceAnalysisExceptionCommentEnabled As Boolean
        Get
            If IsEditable Then
                If (SelectedPriceAnalysisException Is Nothing OrElse SelectedPriceAnalysisException.ID = 0) Then
                    Return True
                Else
                    ' A configured reason disables the comment.
                    Return False
                End If
            Else
                Return False
            End If
        End Get

    End Property
    Public Property IsEditable As Boolean
        Get
            Return m_IsEditable
        End Get
        Set(value As Boolean)
            m_IsEditable = value
            RaisePropertyChanged("IsEditable")
        End Set
    End Property
#End Region

#Region " Methods "

    ''' <summary>
    ''' Order matters: the selection is set first, because for an editable popup a configured reason
    ''' wipes the comment, and the passed comment is assigned afterwards so it survives alongside
    ''' any selection.
    ''' </summary>
    Private Sub InitializeProperties(SelectedPriceAnalysisExceptionId As Integer?, PriceAnalysisExceptionComment As String)

        PopulatePriceAnalysisExceptionChoiceList()


        ' FirstOrDefault leaves the selection Nothing when no entry matches, and passing 0 selects
        ' the 'Other' entry.
        SelectedPriceAnalysisException =
              PriceAnalysisExceptionChoiceList.Where(Function(_Item) _Item.ID = SelectedPriceAnalysisExceptionId).FirstOrDefault

        Me.PriceAnalysisExceptionComment = PriceAnalysisExceptionComment

        ' The setters above marked the page dirty; resetting here makes a freshly opened popup
        ' count as unchanged, so cancelling it brings no prompt.
        PageIsDirty = False

    End Sub


    Private Sub PopulatePriceAnalysisExceptionChoiceList()
        ' Copies only ID and Name from each configured exception into new view-model objects in
        ' configuration order, leaving DisplayOrder at its default.
        Dim exceptions = Model.Configuration.Current.PriceAnalysisExceptions

        PriceAnalysisExceptionChoiceList = New List(Of PriceAnalysisException)
        For Each _Item In exceptions
            Dim obj As New PriceAnalysisException
            obj.ID = _Item.ID
            obj.Name = _Item.Name

            PriceAnalysisExceptionChoiceList.Add(obj)
        Next
        ' ID 0 is what Validate and IsPriceAnalysisExceptionCommentEnabled use to recognise
        ' 'Other', which enables the comment and requires it at save.
        Dim otherPriceAnalysisException As New PriceAnalysisException
        otherPriceAnalysisException.ID = 0
        otherPriceAnalysisException.Name = "Other - Please Specify"
        PriceAnalysisExceptionChoiceList.Add(otherPriceAnalysisException)
    End Sub

    Private Sub OnOk(value As Object)
        ' On failure the popup stays open and the validation error summary is shown instead.
        If Validate() Then
            RaiseEvent OkButtonPressed()
            ShowPopup = False
            PageIsDirty = False
        Else
            ShowValidationErrorSummaryPopup = True
        End If

    End Sub
    Private Sub OnCancel(value As Object)
        ' The prompt appears only for unsaved edits on a page that is not read-only; otherwise it
        ' acts as if No was chosen and closes without saving.
        If PageIsDirty AndAlso Not PageIsReadOnly Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Cancel", MessageBoxButton.YesNoCancel,
                                        MessageBoxImage.Question, AddressOf CancelConfirmation, False)
        Else
            CancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If

    End Sub
    ''' <summary>
    ''' Yes saves through OnOk, No discards and closes, and any other result, such as Cancel, leaves
    ''' the popup open and unchanged.
    ''' </summary>
    Private Sub CancelConfirmation(e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.No Then
            ClearAllValidationErrors()
            ShowValidationErrorSummaryPopup = False
            PageIsDirty = False
            ShowPopup = False
            RaiseEvent CancelButtonPressed()
        ElseIf e.Result = MessageBoxResult.Yes Then
            OnOk(Nothing)
        End If
    End Sub
    ''' <summary>
    ''' A choice must be selected at save; when 'Other' is chosen
    ''' the comment must have a value as well.
    ''' </summary>
    Private Function Validate() As Boolean
        ' All errors are cleared first, so each call reports only the current selection and
        ' comment.
        ClearAllValidationErrors()
        'if no choice is selected, add validation error
        If SelectedPriceAnalysisException Is Nothing OrElse
            Not SelectedPriceAnalysisException.ID.HasValue Then
            ' Both fields get the same error so the selection and comment controls are flagged
            ' together.
            AddValidationError(
                    "SelectedPriceAnalysisException",
                    StringTable.FoodBasketAnalysis.ValidationErrorMessages.PriceAnalysisExceptionChoiceRequired,
                    MessageType.Erratum)
            AddValidationError(
                    "PriceAnalysisExceptionComment",
                    StringTable.FoodBasketAnalysis.ValidationErrorMessages.PriceAnalysisExceptionChoiceRequired,
                    MessageType.Erratum)
        Else
            'if 'other' check for comment
            Dim IsOtherChosen As Boolean? = (SelectedPriceAnalysisException.ID = 0)
            ' In this branch ID has a value, so the test reduces to 'Other' selected with a null
            ' or empty comment: ID 0 with Nothing fails, ID 0 with "x" passes, ID 5 passes
            ' regardless, and a comment of only spaces passes.
            If (Not IsOtherChosen.HasValue OrElse IsOtherChosen.Value) AndAlso
                    String.IsNullOrEmpty(PriceAnalysisExceptionComment) AndAlso
                    IsOtherChosen.HasValue Then
                AddValidationError(
                        "SelectedPriceAnalysisException",
                        StringTable.FoodBasketAnalysis.ValidationErrorMessages.PriceAnalysisExceptionRequired,
                        MessageType.Erratum)
                AddValidationError(
                        "PriceAnalysisExceptionComment",
                        StringTable.FoodBasketAnalysis.ValidationErrorMessages.PriceAnalysisExceptionRequired,
                        MessageType.Erratum)
            End If
        End If
        ' Raising change for both fields makes the view re-read their error state.
        RaisePropertyChanged("SelectedPriceAnalysisException")
        RaisePropertyChanged("PriceAnalysisExceptionComment")

        Return IsValid

    End Function

#End Region

End Class

''' <summary>
''' Item type for the choice list: an ID of Nothing counts as no choice in Validate, ID 0 marks the
''' 'Other' entry, and the setters raise no change notifications.
''' </summary>
Public Class PriceAnalysisException
    Inherits ViewModelBase

    Public Sub New()

    End Sub

    Private m_ID As Integer?
    Private m_Name As String
    Private m_DisplayOrder As Integer


    Public Property ID() As Integer?
        Get
            Return m_ID
        End Get
        Set(ByVal Value As Integer?)
            m_ID = Value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal Value As String)
            m_Name = Value
        End Set
    End Property
    Public Property DisplayOrder() As Integer
        Get
            Return m_DisplayOrder
        End Get
        Set(ByVal Value As Integer)
            m_DisplayOrder = Value
        End Set
    End Property
End Class
