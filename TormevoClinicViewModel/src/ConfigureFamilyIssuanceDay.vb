''' <summary>
''' A popup view model for setting a family's issuance day, either from suggested days supplied by
''' the model or as a custom number typed in. The constructor preselects the first suggestion when
''' there is one, and IsSystemSelectionChecked switches between the two modes, clearing the other
''' mode's value. The save command validates, writes the day through UpdateFamilyIssuanceDay, posts
''' a status message and raises OnFamilyIssuanceDaySelected. The cancel command asks for
''' confirmation when the page is dirty; otherwise it resets the selection and closes.
''' </summary>
Public Class ConfigureFamilyIssuanceDay
    Inherits ViewModelBase


    Private m_Family As Model.Family
    Public Delegate Sub OnFamilyIssuanceDaySelectedEventHandler()
    Public Event OnFamilyIssuanceDaySelected As OnFamilyIssuanceDaySelectedEventHandler

#Region "Constructors"


    Public Sub New(ByVal Family As Model.Family)

        ' Family must not be Nothing, because its ID is read to load the suggestions before the
        ' other constructor runs.
        Me.New(Family, Model.FoodIssuance.GetFamilyIssuanceDays(Family.ID))

    End Sub

    Public Sub New(ByVal Family As Model.Family, ByVal FamilyIssuanceDays As IList(Of Model.FamilyIssuanceDay))
        m_Family = Family
        ' Count is used as a Boolean, so any non-zero count passes. The fields are set directly,
        ' not through the properties, so the page does not start dirty. With no suggestions the
        ' list stays Nothing and custom mode is active, because m_IsSystemSelectionChecked
        ' defaults to False.
        If FamilyIssuanceDays IsNot Nothing AndAlso FamilyIssuanceDays.Count Then
            Me.FamilyIssuanceDays = FamilyIssuanceDays
            m_SelectedFamilyIssuanceDay = FamilyIssuanceDays(0)
            m_IsSystemSelectionChecked = True
        End If

    End Sub

#End Region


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

    Private m_FamilyIssuanceDays As IList(Of Model.FamilyIssuanceDay)
    Public Property FamilyIssuanceDays As IList(Of Model.FamilyIssuanceDay)
        Get
            Return m_FamilyIssuanceDays
        End Get
        Private Set(ByVal value As IList(Of Model.FamilyIssuanceDay))
            m_FamilyIssuanceDays = value
            RaisePropertyChanged("FamilyIssuanceDays")
        End Set
    End Property

    Private m_SelectedFamilyIssuanceDay As Model.FamilyIssuanceDay
    Public Property SelectedFamilyIssuanceDay As Model.FamilyIssuanceDay
        Get
            Return m_SelectedFamilyIssuanceDay
        End Get
        Set(ByVal value As Model.FamilyIssuanceDay)
            ' Each edit clears earlier validation errors and marks the page dirty, which makes
            ' cancel ask for confirmation.
            Me.ClearAllValidationErrors()
            m_SelectedFamilyIssuanceDay = value
            Me.PageIsDirty = True
            RaisePropertyChanged("SelectedFamilyIssuanceDay")
        End Set
    End Property

    Private m_CustomFamilyIssuanceDay As Nullable(Of Integer)
    Public Property CustomFamilyIssuanceDay As Nullable(Of Integer)
        Get
            Return m_CustomFamilyIssuanceDay
        End Get
        Set(ByVal value As Nullable(Of Integer))
            Me.ClearAllValidationErrors()
            m_CustomFamilyIssuanceDay = value
            Me.PageIsDirty = True
            RaisePropertyChanged("CustomFamilyIssuanceDay")
        End Set
    End Property

    Private m_IsSystemSelectionChecked As Boolean
    Public Property IsSystemSelectionChecked As Boolean
        Get
            Return m_IsSystemSelectionChecked
        End Get
        Set(ByVal value As Boolean)
            m_IsSystemSelectionChecked = value
            ' Clearing the other mode's value goes through its property, so switching modes also
            ' marks the page dirty and clears validation errors.
            If value Then
                Me.CustomFamilyIssuanceDay = Nothing
            Else
                Me.SelectedFamilyIssuanceDay = Nothing
            End If
            RaisePropertyChanged("IsSystemSelectionChecked", "CustomFamilyIssuanceDay", "SelectedFamilyIssuanceDay")
        End Set
    End Property

#Region "Command Bindings"

    Public ReadOnly Property BPSaveCommand As System.Windows.Input.ICommand
        Get
            ' A new RelayCommand is built each time the property is read. Saving is disabled while
            ' the page is read-only.
            Return New RelayCommand(AddressOf OnPopupOk, Function() Not Me.PageIsReadOnly)
        End Get
    End Property
    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnPopupCancel)
        End Get
    End Property

#End Region


    ''' <summary>
    ''' Every error goes under the single key FamilyIssuanceDay. In custom mode the day must be 1 to
    ''' 28 inclusive: 0 or 29 gives the invalid-day message, and an empty value gives the required
    ''' message. The result is IsValid after the checks.
    ''' </summary>
    Private Function Validate() As Boolean
        Me.ClearAllValidationErrors()
        If Me.IsSystemSelectionChecked Then
            If Me.SelectedFamilyIssuanceDay Is Nothing Then
                Me.AddValidationError("FamilyIssuanceDay", StringTable.Food.FamilyIssuanceDayConfiguration.ValidationErrorMessages.IssuanceDayRequired, MessageType.Erratum)
            End If
        Else
            If Not Me.CustomFamilyIssuanceDay.HasValue Then
                Me.AddValidationError("FamilyIssuanceDay", StringTable.Food.FamilyIssuanceDayConfiguration.ValidationErrorMessages.IssuanceDayRequired, MessageType.Erratum)
            ElseIf Me.CustomFamilyIssuanceDay < 1 OrElse Me.CustomFamilyIssuanceDay > 28 Then
                Me.AddValidationError("FamilyIssuanceDay", StringTable.Food.FamilyIssuanceDayConfiguration.ValidationErrorMessages.InValidIssuanceDay, MessageType.Erratum)
            End If
        End If
        Me.RaisePropertyChanged("ValidationErrors")

        Me.IsValidationErrorSummaryVisible = Not IsValid

        Return IsValid
    End Function

    Private Sub OnPopupOk(ByVal NavigateTo As Object)
        Try
            If Me.Validate() Then
                Dim issuanceDay As Integer
                If Not Me.IsSystemSelectionChecked Then
                    issuanceDay = Me.CustomFamilyIssuanceDay.Value
                Else
                    issuanceDay = Me.SelectedFamilyIssuanceDay.IssuanceDay
                End If

                ' When the chosen day equals the family's current day, nothing is saved, no
                ' message is posted and no event is raised, but the popup still closes. For
                ' example, a current day of 5 and a custom 5 skip the update.
                If Not m_Family.IssuanceDay.HasValue OrElse m_Family.IssuanceDay <> issuanceDay Then

                    Dim previousIssuanceDay As Nullable(Of Integer) = m_Family.IssuanceDay
                    m_Family.IssuanceDay = issuanceDay
                    ' The argument is True when disconnected. The new day is set on the family
                    ' before this call and put back if the update fails or throws. The event
                    ' below is raised whether the update reports success or failure.
                    Dim res As Boolean = False
                    Try
                        res = m_Family.UpdateFamilyIssuanceDay(Not ProxyService.DisconnectedParameters.Online)
                    Finally
                        If Not res Then m_Family.IssuanceDay = previousIssuanceDay
                    End Try
                    If res Then
                        PostStatusMessage(StringTable.Food.FamilyIssuanceDayConfiguration.InformationMessages.IssuanceDayUpdateSuccess)
                    Else
                        PostStatusMessage(StringTable.Food.FamilyIssuanceDayConfiguration.InformationMessages.IssuanceDayUpdateFail)
                    End If
                    Me.PageIsDirty = False
                    RaiseEvent OnFamilyIssuanceDaySelected()
                End If
                ' Not reached when validation fails, so the popup stays open with the error
                ' summary showing.
                Me.ShowPopup = False

            End If
        Catch ex As Exception
            ' Any exception, including one that passes through the rollback in the Finally block,
            ' only posts the failure message and leaves the popup open.
            PostStatusMessage(StringTable.Food.FamilyIssuanceDayConfiguration.InformationMessages.IssuanceDayUpdateFail)
        End Try
    End Sub
    Private Sub OnPopupCancel(ByVal NavigateTo As Object)
        ' A dirty, editable page gets a Yes/No/Cancel box whose answer arrives in
        ' OnCancelConfirmation. Otherwise OnCancelConfirmation is called directly with No, which
        ' resets and closes.
        If Me.PageIsDirty AndAlso Not Me.PageIsReadOnly Then
            ShowMessageBox(
                   StringTable.GeneralCancelMessage,
                   "Confirm Save",
                   MessageBoxButton.YesNoCancel,
                   MessageBoxImage.Exclamation,
                     New MessageBoxVM.AButtonPressedEventHandler(AddressOf OnCancelConfirmation),
                   False)
        Else
            OnCancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If
    End Sub

    Private Sub OnCancelConfirmation(ByVal Param As MessageBoxButtonPressedEventArgs)

        ' Yes runs the save path, which closes only if validation passes. Cancel matches neither
        ' branch and leaves the popup open.
        If Param.Result = MessageBoxResult.Yes Then
            OnPopupOk(Nothing)
        ElseIf Param.Result = MessageBoxResult.No Then
            Me.ClearAllValidationErrors()
            Me.RaisePropertyChanged("ValidationErrors")

            Me.IsValidationErrorSummaryVisible = Not IsValid

            ' Resets to system selection with the first suggested day, or to an empty custom
            ' day when there are none. These setters mark the page dirty again.
            If Me.FamilyIssuanceDays IsNot Nothing AndAlso Me.FamilyIssuanceDays.Count Then
                Me.IsSystemSelectionChecked = True
                Me.SelectedFamilyIssuanceDay = Me.FamilyIssuanceDays(0)
            Else
                Me.IsSystemSelectionChecked = False
                Me.CustomFamilyIssuanceDay = Nothing
            End If
            Me.ShowPopup = False
        End If
    End Sub

End Class
