' Backs a popup for creating or editing a news item. One constructor starts a blank item dated
' today with a five-day expiry, and the other loads an existing item by ID. Editable properties
' mark the page dirty, and most revalidate the fields they affect. Save reruns the checks through
' CheckPreSaveValidation, then copies the values onto the model, tags it with the user's current
' state, clinic or local-agency context, and saves it. Cancel asks for confirmation only when
' there are unsaved changes.
Imports Tormevo.Model
Imports Tormevo.Framework.ExceptionManagement

Public Class ModifyNewsItem
    Inherits ViewModelBase

#Region "Events"
    ''' <summary>
    ''' occurs when save or cancel is clicked
    ''' </summary>
    ''' <remarks></remarks>
    Public Event ModifyScreenClosed()
#End Region

    ''' <summary>
    ''' Model object edited by this screen; the properties hold working copies that OnSave writes
    ''' back.
    ''' </summary>
    Dim m_News As Tormevo.Model.News
    Dim m_ShowPopup As Boolean
    Dim m_Title As String
    Dim m_NewsArticle As String
    Dim m_ExternalLink As String
    Dim m_EffectiveDate As Date
    Dim m_ExpirationDate As Date
    Dim m_PriorityList As List(Of String)
    ''' <summary>
    ''' Holds an index into PriorityList, not a PriorityID; OnSave and the edit constructor
    ''' translate between the two.
    ''' </summary>
    Dim m_SelectedPriority As Integer

#Region "Public Properties"
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")

        End Set
    End Property

    Public Property Title() As String
        Get
            Return m_Title
        End Get
        Set(ByVal value As String)
            m_Title = value
            RaisePropertyChanged("Title")
            PageIsDirty = True
            Validate("Title")
        End Set
    End Property

    ''' <summary>
    ''' Either article text or an external link satisfies the content rule, so a change to either
    ''' one revalidates both fields.
    ''' </summary>
    Public Property NewsArticle() As String
        Get
            Return m_NewsArticle
        End Get
        Set(ByVal value As String)
            m_NewsArticle = value
            RaisePropertyChanged("NewsArticle")
            Validate("ExternalLink")
            Validate("NewsArticle")
            PageIsDirty = True
        End Set
    End Property
    Public Property ExternalLink() As String
        Get
            Return m_ExternalLink
        End Get
        Set(ByVal value As String)
            m_ExternalLink = value
            RaisePropertyChanged("ExternalLink")
            PageIsDirty = True
            Validate("ExternalLink")
            Validate("NewsArticle")
        End Set
    End Property

    ''' <summary>
    ''' The date setters do nothing when the value is unchanged, so reassigning the same date
    ''' neither dirties the page nor reruns validation.
    ''' </summary>
    Public Property EffectiveDate() As Date
        Get
            Return m_EffectiveDate
        End Get
        Set(ByVal value As Date)
            If m_EffectiveDate <> value Then
                m_EffectiveDate = value
                RaisePropertyChanged("EffectiveDate")
                PageIsDirty = True
                Validate("EffectiveDate")
            End If
        End Set
    End Property
    Public Property ExpirationDate() As Date
        Get
            Return m_ExpirationDate
        End Get
        Set(ByVal value As Date)
            If m_ExpirationDate <> value Then
                m_ExpirationDate = value
                RaisePropertyChanged("ExpirationDate")
                PageIsDirty = True
                Validate("ExpirationDate")
            End If
        End Set
    End Property
    Public Property PriorityList() As List(Of String)
        Get
            Return m_PriorityList
        End Get
        Set(ByVal value As List(Of String))
            m_PriorityList = value
        End Set
    End Property

    Public Property SelectedPriority() As Integer
        Get
            Return m_SelectedPriority
        End Get
        Set(ByVal value As Integer)
            m_SelectedPriority = value
            RaisePropertyChanged("SelectedPriority")
            PageIsDirty = True
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Priority names are added in index order, High at 0 and Low at 1. This matches the
    ''' index-to-PriorityID mapping used on save.
    ''' </summary>
    Private Sub Initialize()

        PriorityList = New List(Of String)
        PriorityList.Add("High")
        PriorityList.Add("Low")
        HelpLink = Help.Maintain_News_Items
    End Sub

    ''' <summary>
    ''' New News
    ''' </summary>
    Public Sub New()
        ' Order matters here. Setting EffectiveDate first validates it against the still-default,
        ' earlier ExpirationDate, which adds an ExpirationDate error. The next assignment, today
        ' plus 5 days, revalidates ExpirationDate and clears that error.
        m_News = New Tormevo.Model.News
        EffectiveDate = TormevoDate.Today
        ExpirationDate = DateAdd(DateInterval.Day, 5, Tormevo.Model.TormevoDate.Today)
        ' Index 1 is Low, which is stored as PriorityID 2.
        SelectedPriority = 1
        ' Written straight to the field, bypassing the setter. The content checks treat this
        ' single space the same as empty text.
        m_NewsArticle = " "

        Initialize()
        'reset PageIsDirty to false - this ensures changes made in bound property
        'getters/setters result in PageIsDirty set to True. Setting it to true in the setter
        'fires NotifyChanges to the view which causes odd side effects (like the asterisk appearing
        'that's used to denote mandatory fields)
        PageIsDirty = False
    End Sub

    ''' <summary>
    ''' View / modify existing News
    ''' </summary>
    ''' <param name="newsID"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal newsId As Integer)

        ' When no item is found, a blank model is used and every field is left empty. Otherwise
        ' Title, ExternalLink and NewsArticle go through their setters and run validation, while
        ' the dates are written to their fields and not validated here. ExternalLink is checked
        ' before NewsArticle is loaded, but the NewsArticle setter revalidates it afterwards.
        m_News = Tormevo.Model.News.GetNewsbyId(newsId)
        If m_News Is Nothing Then
            m_News = New Tormevo.Model.News
        Else
            Title = m_News.Title
            ExternalLink = m_News.ExternalLink
            m_EffectiveDate = m_News.EffectiveDate
            m_ExpirationDate = m_News.ExpirationDate
            NewsArticle = m_News.NewsArticle
            ' PriorityID 1 becomes index 0 (High); any other ID becomes index 1.
            If m_News.PriorityID = 1 Then
                SelectedPriority = 0
            Else
                SelectedPriority = 1
            End If
        End If
        Initialize()
        'reset PageIsDirty to false - this ensures changes made in bound property
        'getters/setters result in PageIsDirty set to True. Setting it to true in the setter
        'fires NotifyChanges to the view which causes odd side effects (like the asterisk appearing
        'that's used to denote mandatory fields)
        PageIsDirty = False

    End Sub
    ''' <summary>
    ''' Only a valid form is written. The fields are copied to the model, the priority index is
    ''' converted back, and the owning location is set; then the model is saved, the dirty flag
    ''' reset, the popup closed and ModifyScreenClosed raised. When the form is invalid, the popup
    ''' stays open with the error summary shown.
    ''' </summary>
    Private Sub OnSave(ByVal value As Object)

        CheckPreSaveValidation()
        If IsValid Then
            IsValidationErrorSummaryVisible = False

            m_News.Title = Title
            m_News.ExternalLink = ExternalLink
            If SelectedPriority = 0 Then
                m_News.PriorityID = 1

            Else
                m_News.PriorityID = 2
            End If

            m_News.EffectiveDate = EffectiveDate
            m_News.ExpirationDate = ExpirationDate
            m_News.NewsArticle = NewsArticle
            ' Exactly one of StateID, ClinicID and LAID is set from the user's selected location,
            ' and the other two are cleared. For any other context value, none of the three is
            ' changed.
            Select Case AppUser.LocationContext
                Case LocationContext.State
                    m_News.StateID = AppUser.SelectedStateAgency.ID
                    m_News.ClinicID = Nothing
                    m_News.LAID = Nothing
                Case LocationContext.Clinic
                    m_News.ClinicID = AppUser.SelectedClinicLocation.ID
                    m_News.StateID = Nothing
                    m_News.LAID = Nothing
                Case LocationContext.LocalAgency
                    m_News.LAID = AppUser.SelectedLocalAgency.ID
                    m_News.StateID = Nothing
                    m_News.ClinicID = Nothing
            End Select

            m_News.Save()
            'reset dirty flag
            PageIsDirty = False
            ShowPopup = False
            RaiseEvent ModifyScreenClosed()
        Else
            IsValidationErrorSummaryVisible = True
        End If

    End Sub

    Private Sub OnCancel(ByVal value As Object)

        ' Unsaved changes prompt a Yes/No/Cancel question, which CancelConfirmation answers; a
        ' clean page simply closes the popup.
        If PageIsDirty Then

            ShowMessageBox(StringTable.GeneralCancelMessage, "Cancel News Changes", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, New MessageBoxVM.AButtonPressedEventHandler(AddressOf CancelConfirmation), False)

        Else
            ShowPopup = False
        End If

    End Sub

    ''' <summary>
    ''' Asks if user wants to save their changes when canceling out of page
    ''' </summary>
    ''' <param name="e">MessageBoxButtonPressedEventArgs</param>
    ''' <remarks></remarks>
    Private Sub CancelConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        'e.Result equates to which button the user chose (Yes,No,Cancel)
        Select Case e.Result
            ' Yes saves, which closes the popup only if the form is valid; otherwise the errors
            ' are shown and the popup stays open.
            Case MessageBoxResult.Yes
                OnSave(Nothing)
            ' No discards the edits. Errors and the dirty flag are cleared before closing, and the
            ' model keeps its earlier values because only OnSave writes to it.
            Case MessageBoxResult.No
                ClearAllValidationErrors()
                ShowValidationErrorSummaryPopup = False
                PageIsDirty = False
                ShowPopup = False
            Case MessageBoxResult.Cancel
                Exit Sub
        End Select

    End Sub

    ''' <summary>
    ''' Sets error messages when user does not enter required data
    ''' </summary>
    ''' <param name="propertyName">The name of the property the error is being checked against</param>
    ''' <remarks></remarks>
    Private Sub Validate(ByVal propertyName As String)
        ' Errors for the named field are cleared first, so each call replaces that field's earlier
        ' result. After the checks, all five text and date properties are raised so the bindings
        ' re-read them.
        ClearValidationErrors(propertyName)
        Select Case propertyName
            Case "Title"
                If String.IsNullOrEmpty(Title) Then AddValidationError(propertyName, StringTable.Operations.News.ValidationErrorMessages.TitlecannotbeEmpty, MessageType.Erratum)
            Case "ExternalLink"
                ' A non-empty link must pass IsUrlValid. An empty link is an error only when the
                ' article is also empty or holds the single-space placeholder.
                If Not String.IsNullOrEmpty(ExternalLink) Then
                    If Not IsUrlValid(ExternalLink) Then AddValidationError(propertyName, StringTable.Operations.News.ValidationErrorMessages.CorrectExternalLinkformat, MessageType.Erratum)
                Else
                    If String.IsNullOrEmpty(NewsArticle) OrElse NewsArticle = " " Then
                        AddValidationError(propertyName, StringTable.Operations.News.ValidationErrorMessages.ExternalLinkOrArticleTextRequired, MessageType.Erratum)
                    End If
                End If
            Case "EffectiveDate"
                If String.IsNullOrEmpty(EffectiveDate.ToString) Then
                    AddValidationError(propertyName, StringTable.Operations.News.ValidationErrorMessages.EffectiveDatecannotbeEmpty, MessageType.Erratum)
                ElseIf ExpirationDate < EffectiveDate Then
                    ClearValidationErrors("ExpirationDate")
                    AddValidationError("ExpirationDate", StringTable.Operations.News.ValidationErrorMessages.ExpirationDateshouldbegreaterthanEffectivedate, MessageType.Erratum)
                Else
                    Validate("ExpirationDate")
                End If
            Case "ExpirationDate"
                If String.IsNullOrEmpty(ExpirationDate.ToString) Then
                    AddValidationError(propertyName, StringTable.Operations.News.ValidationErrorMessages.ExpirationDatecannotbeEmpty, MessageType.Erratum)
                ElseIf ExpirationDate < EffectiveDate Then
                    AddValidationError(propertyName, StringTable.Operations.News.ValidationErrorMessages.ExpirationDateshouldbegreaterthanEffectivedate, MessageType.Erratum)
                ElseIf ExpirationDate < TormevoDateTime.Now.Date Then
                    AddValidationError(propertyName, StringTable.Operations.News.ValidationErrorMessages.ExpirationDateshouldnotbeinthepast, MessageType.Erratum)
                End If
            Case "NewsArticle"
                If (String.IsNullOrEmpty(NewsArticle) OrElse NewsArticle = " ") AndAlso String.IsNullOrEmpty(ExternalLink) Then
                    AddValidationError(propertyName, StringTable.Operations.News.ValidationErrorMessages.ExternalLinkOrArticleTextRequired, False, MessageType.Erratum)
                End If

        End Select
        RaisePropertyChanged("Title", "ExternalLink", "NewsArticle", "EffectiveDate", "ExpirationDate")
    End Sub
    ''' <summary>
    ''' Requires an http or https scheme, then a host with at least one dot between labels made of
    ''' word characters or hyphens. An optional numeric port and optional text starting with /, ? or
    ''' # may follow. A host with no dot, or text without the scheme, fails.
    ''' </summary>
    Private Function IsUrlValid(ByVal Url As String) As Boolean
        Return Text.RegularExpressions.Regex.IsMatch(Url, "^(http|https)://([\w-]+\.)+[\w-]+(:\d+)?([/?#].*)?$")
    End Function

    ''' <summary>
    ''' Clears every error, then runs Validate for each of the five fields that HasBeenValidated
    ''' reports as not yet validated.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        ClearAllValidationErrors()

        If Not HasBeenValidated("Title") Then
            Validate("Title")
        End If


        If Not HasBeenValidated("ExternalLink") Then
            Validate("ExternalLink")
        End If

        If Not HasBeenValidated("EffectiveDate") Then
            Validate("EffectiveDate")
        End If

        If Not HasBeenValidated("ExpirationDate") Then
            Validate("ExpirationDate")

        End If


        If Not HasBeenValidated("NewsArticle") Then
            Validate("NewsArticle")
        End If


    End Sub

    ''' <summary>
    ''' Each read returns a new RelayCommand bound to OnSave; BPCancelCommand does the same for
    ''' OnCancel.
    ''' </summary>
    Public ReadOnly Property SaveCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

End Class
