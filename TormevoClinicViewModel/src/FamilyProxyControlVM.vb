' Edits one family proxy and its activation record, normally one of the two proxy slots, as a
' bindable view model with per-field validation, dirty tracking and persistence. Name and date
' setters write straight into the shared Proxy and FamilyProxyActivation models, then run
' Validate, which clears and re-adds errors for one field, and cross-check the related date
' fields. Validation can be switched off, and the second proxy turns it on or off as its names are
' filled in or cleared. Save first stores the comment thread so its ID is on the proxy, then
' inserts or updates the activation. OnAddNew and OnReactivate start a fresh activation for the
' same family and slot, keeping the previous inactive date.
Imports Tormevo.Model
Imports Tormevo.Common.Utilities
Imports Tormevo.Framework.ViewModelExtensions
Imports System.Windows.Input

Public Class FamilyProxyControlVM
    Inherits ViewModelBase

    ''' <summary>
    ''' Activation record being edited; the Proxy it holds is also kept in m_Proxy, and both are
    ''' replaced together by OnAddNew.
    ''' </summary>
    Private m_FamilyProxyActivation As FamilyProxyActivation
    ''' <summary>
    ''' Inactive date of the activation being replaced, captured by OnAddNew and OnReactivate and
    ''' handed to the new activation as UpdatedInactiveDate.
    ''' </summary>
    Private m_UpdatedInactiveDate As Nullable(Of DateTime)

    ''' <summary>
    ''' Cached view wrapper for the inactivation reason, used by the setter to decide whether the
    ''' choice changed.
    ''' </summary>
    Private m_ReasonInactivated As Lookup.ReasonInactivated

    ''' <summary>
    ''' Starts True, so an existing first proxy validates from the start; the constructor turns it
    ''' off for a blank proxy.
    ''' </summary>
    Private m_IsValidationActive As Boolean = True
    Private m_ProxyTypeErrorText As String
    ''' <summary>
    ''' Field names raised together so bound controls re-read their values and error adorners after
    ''' a reset or when validation is switched off.
    ''' </summary>
    Private Readonly m_PropertiesToValidate() As String = {"FirstName", "LastName", "AssignedDate", "DateOfBirth", "ActiveDate", "InactiveDate", "ReasonInactivated"}

    ''' <summary>
    ''' Active and assigned dates as loaded by the constructor; Validate treats them as lower bounds
    ''' for edits to a saved activation. They stay at DateTime's default for a blank proxy.
    ''' </summary>
    Private m_CurrentActiveDate As DateTime
    Private m_CurrentAssignedDate As DateTime


    Private m_ProxyThreadedCommentsVM As ThreadedComments

#Region " Properties "

    Public ReadOnly Property Proxy() As Proxy
        Get
            Return m_Proxy
        End Get
    End Property

    Public ReadOnly Property FamilyProxyActivation() As FamilyProxyActivation
        Get
            Return m_FamilyProxyActivation
        End Get
    End Property


    Public ReadOnly Property IsProxy1() As Boolean
        Get
            Return m_FamilyProxyActivation.IsProxy1
        End Get
    End Property

    Public ReadOnly Property IsActive() As Boolean
        Get
            Return m_FamilyProxyActivation.IsActive
        End Get
    End Property

    ''' <summary>
    ''' Input is trimmed and blank text becomes Nothing. VB string comparison treats Nothing and an
    ''' empty string as equal, so clearing an already empty name does not mark the page dirty.
    ''' </summary>
    Public Property FirstName() As String
        Get
            Return m_Proxy.FirstName
        End Get
        Set(ByVal value As String)
            If (Not value Is Nothing) Then value = value.Trim()
            If (String.IsNullOrWhiteSpace(value)) Then value = Nothing

            If m_Proxy.FirstName <> value Then
                IsEBAModified = True
                PageIsDirty = True
            End If
            m_Proxy.FirstName = value
            ' Runs before Validate because, for the second proxy, clearing both names turns
            ' validation off and entering a name turns it on and fills default dates.
            CheckProxy2Required()
            Validate("FirstName")
            RaisePropertyChanged("FirstName")
        End Set
    End Property

    Public Property MiddleName() As String
        Get
            Return m_Proxy.MiddleName
        End Get
        Set(ByVal value As String)
            If (Not value Is Nothing) Then value = value.Trim()
            If (String.IsNullOrWhiteSpace(value)) Then value = Nothing

            If m_Proxy.MiddleName <> value Then
                IsEBAModified = True
                PageIsDirty = True
            End If
            m_Proxy.MiddleName = value

            RaisePropertyChanged("MiddleName")
        End Set
    End Property


    Public Property LastName() As String
        Get
            Return m_Proxy.LastName
        End Get
        Set(ByVal value As String)
            If (Not value Is Nothing) Then value = value.Trim()
            If (String.IsNullOrWhiteSpace(value)) Then value = Nothing

            If m_Proxy.LastName <> value Then
                IsEBAModified = True
                PageIsDirty = True
            End If
            m_Proxy.LastName = value
            CheckProxy2Required()
            Validate("LastName")
            RaisePropertyChanged("LastName")
        End Set
    End Property

    Public Property DateOfBirth() As Nullable(Of DateTime)
        Get
            Return m_Proxy.DateOfBirth
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            ' Nullable Equals counts Nothing against Nothing as equal, so only a real change sets
            ' the dirty flags; date of birth and the names are the only fields that set
            ' IsEBAModified.
            If Not m_Proxy.DateOfBirth.Equals(value) Then
                IsEBAModified = True
                PageIsDirty = True
            End If
            m_Proxy.DateOfBirth = value
            Validate("DateOfBirth")

            RaisePropertyChanged("DateOfBirth")
        End Set
    End Property

    Public Property AssignedDate() As Nullable(Of DateTime)
        Get
            Return m_Proxy.AssignedDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            ' Assigned date marks only the page dirty, not IsEBAModified.
            If Not m_Proxy.AssignedDate.Equals(value) Then
                PageIsDirty = True
            End If
            m_Proxy.AssignedDate = value
            Validate("AssignedDate")
            ' Assigned date bounds the active date, and the active date bounds the inactive date,
            ' so dependent dates that are set are revalidated and all three are re-raised to
            ' refresh their errors.
            If Not m_FamilyProxyActivation.ActiveDate Is Nothing Then
                Validate("ActiveDate")
            End If
            If Not m_FamilyProxyActivation.InactiveDate Is Nothing Then
                Validate("InactiveDate")
            End If

            RaisePropertyChanged("AssignedDate", "ActiveDate", "InactiveDate")
        End Set
    End Property

    Public Property ActiveDate() As Nullable(Of DateTime)
        Get
            Return m_FamilyProxyActivation.ActiveDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            If Not m_FamilyProxyActivation.ActiveDate.Equals(value) Then
                PageIsDirty = True
            End If

            m_FamilyProxyActivation.ActiveDate = value
            ' Revalidates the assigned date as well, since Validate requires it to be on or before
            ' the active date.
            If Not m_Proxy.AssignedDate Is Nothing Then Validate("AssignedDate")
            Validate("ActiveDate")
            If Not m_FamilyProxyActivation.InactiveDate Is Nothing Then
                Validate("InactiveDate")
            End If

            RaisePropertyChanged("AssignedDate", "ActiveDate", "InactiveDate")
        End Set
    End Property

    Public Property InactiveDate() As Nullable(Of DateTime)
        Get
            Return m_FamilyProxyActivation.InactiveDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            ' Page is dirty when a value appears, disappears, or differs from the stored one;
            ' Nothing replacing Nothing leaves it unchanged.
            If (value.HasValue) Then
                If (m_FamilyProxyActivation.InactiveDate.HasValue) Then
                    If (m_FamilyProxyActivation.InactiveDate.Value <> value.Value) Then
                        PageIsDirty = True
                    End If
                Else
                    PageIsDirty = True
                End If
            Else
                If (m_FamilyProxyActivation.InactiveDate.HasValue) Then
                    PageIsDirty = True
                End If
            End If

            m_FamilyProxyActivation.InactiveDate = value
            If Not m_Proxy.AssignedDate Is Nothing Then Validate("AssignedDate")
            If Not m_FamilyProxyActivation.ActiveDate Is Nothing Then Validate("ActiveDate")

            If (value.HasValue) Then
                Validate("InactiveDate")
                ' DateDiff from the inactive date to today is positive only when the inactive date
                ' is in the past; for example, yesterday gives 1. The add-new/reactivate option
                ' appears only for a saved activation (ID above 0) whose new inactive date passed
                ' validation.
                If (Not HasError("InactiveDate") AndAlso (DateDiff(DateInterval.Day, InactiveDate.Value, TormevoDate.Today.Date) > 0) AndAlso (m_FamilyProxyActivation.ID > 0)) Then
                    IsAddNewOrResetProxyVisible = True
                End If
            Else
                ' Clearing the inactive date removes its errors and the reason, because a reason
                ' only applies to an inactive proxy.
                ClearValidationErrors("InactiveDate")
                ReasonInactivated = Nothing
            End If

            RaisePropertyChanged("InactiveDate", "IsReasonInactivatedEnabled")
        End Set
    End Property

    Public ReadOnly Property IsReasonInactivatedEnabled() As Boolean
        Get
            Return (InactiveDate.HasValue)
        End Get
    End Property

    ''' <summary>
    ''' When the model holds a reason, each read builds a fresh wrapper from it and overwrites the
    ''' cache; otherwise the cached wrapper is returned.
    ''' </summary>
    Public Property ReasonInactivated() As Lookup.ReasonInactivated
        Get
            If Not m_FamilyProxyActivation.ReasonInactivated Is Nothing Then
                m_ReasonInactivated = New Lookup.ReasonInactivated(m_FamilyProxyActivation.ReasonInactivated)
            End If
            Return m_ReasonInactivated
        End Get
        Set(ByVal value As Lookup.ReasonInactivated)
            ' Changes are detected by reason ID, so choosing another wrapper for the same reason
            ' does not mark the page dirty.
            If Not value Is Nothing Then
                If Not m_ReasonInactivated Is Nothing Then
                    If (m_ReasonInactivated.ID <> value.ID) Then
                        PageIsDirty = True
                    End If
                Else
                    PageIsDirty = True
                End If
            Else
                If Not m_ReasonInactivated Is Nothing Then
                    PageIsDirty = True
                End If
            End If

            m_ReasonInactivated = value
            ' Writes the underlying model of the chosen reason, or Nothing, back to the activation
            ' so Save persists it.
            m_FamilyProxyActivation.ReasonInactivated = If(m_ReasonInactivated Is Nothing, Nothing, m_ReasonInactivated.ReasonInactivatedModel)
            RaisePropertyChanged("ReasonInactivated")
        End Set
    End Property

    Public Property IsValidationActive As Boolean
        Get
            Return m_IsValidationActive
        End Get
        Set(ByVal value As Boolean)
            m_IsValidationActive = value
            RaisePropertyChanged("IsValidationActive")
            ' Turning validation off removes every error and re-raises the validated fields so
            ' their error adorners are cleared in the view.
            If Not m_IsValidationActive Then
                ClearAllValidationErrors()
                ClearAdornerEffect()
            End If
        End Set
    End Property

    Public Property IsAddNewOrResetProxyVisible As Boolean
        Get
            Return m_IsAddNewOrResetProxyVisible
        End Get
        Private Set(ByVal value As Boolean)
            m_IsAddNewOrResetProxyVisible = value
            RaisePropertyChanged("IsAddNewOrResetProxyVisible")
        End Set
    End Property

    ''' <summary>
    ''' Slot label, "Proxy 1" or "Proxy 2", inserted into every validation message.
    ''' </summary>
    Private ReadOnly Property GetProxyString As String
        Get
            Return If(IsProxy1, "Proxy 1", "Proxy 2")
        End Get
    End Property

    Public Overrides Property PageIsDirty() As Boolean
        Get
            ' Reading this also builds the comment view model if it does not exist yet, so unsaved
            ' comments count as unsaved page changes.
            Return MyBase.PageIsDirty OrElse ProxyThreadedCommentsVM.PageIsDirty

        End Get
        Set(ByVal value As Boolean)
            MyBase.PageIsDirty = value
        End Set
    End Property

    Public ReadOnly Property ProxyReasonsInactivated As IList(Of Lookup.ReasonInactivated)
        Get
            ' Reason choices for the picker come from shared configuration, not from this proxy.
            Return ConfigurationVM.ProxyReasonsInactivated
        End Get
    End Property

    Public Property IsEBAModified As Boolean
        Get
            Return m_IsEBAModified
        End Get
        Set(ByVal value As Boolean)
            m_IsEBAModified = value
        End Set
    End Property

    Public ReadOnly Property ProxyThreadedCommentsVM() As ThreadedComments
        Get
            ' Built once per proxy, so the handlers are attached only once; adding a new proxy
            ' detaches them and builds it anew.
            If m_ProxyThreadedCommentsVM Is Nothing Then
                If Proxy.CommentThreadID IsNot Nothing Then
                    m_ProxyThreadedCommentsVM = New ThreadedComments(New CommentThread() With {.ID = Proxy.CommentThreadID})
                Else
                    m_ProxyThreadedCommentsVM = New ThreadedComments()
                End If
                AddHandler m_ProxyThreadedCommentsVM.CommentAdded, AddressOf NotifyProxyThreadedCommentsUpdated
                AddHandler m_ProxyThreadedCommentsVM.CommentEdited, AddressOf NotifyProxyThreadedCommentsUpdated
                AddHandler m_ProxyThreadedCommentsVM.CommentDeleted, AddressOf NotifyProxyThreadedCommentsUpdated
            End If
            Return m_ProxyThreadedCommentsVM
        End Get
    End Property
#End Region


#Region " Constructors "

    Public Sub New(ByVal _FamilyProxy As FamilyProxyActivation, ByVal IsProxy1 As Boolean)

        ' Without an activation, a blank Proxy and a new activation are built, and validation
        ' stays off until data is entered.
        If (_FamilyProxy Is Nothing) Then
            m_Proxy = New Proxy
            m_IsValidationActive = False
            m_FamilyProxyActivation = New FamilyProxyActivation(Nothing, m_Proxy, IsProxy1)
        Else
            m_FamilyProxyActivation = _FamilyProxy
            m_Proxy = m_FamilyProxyActivation.Proxy
            ' Loaded dates become the lower bounds that Validate enforces for later edits.
            m_CurrentActiveDate = m_FamilyProxyActivation.ActiveDate
            m_CurrentAssignedDate = m_Proxy.AssignedDate

            ' A loaded activation whose inactive date is already past shows the add-new/reactivate
            ' option right away.
            If (Not InactiveDate Is Nothing AndAlso DateDiff(DateInterval.Day, InactiveDate, TormevoDate.Today.Date) > 0) Then
                IsAddNewOrResetProxyVisible = True
            End If

            If Not IsProxy1 Then IsValidationActive = True
        End If
        ' Setting the slot last covers both branches; IsProxy1 and GetProxyString read it from
        ' here.
        m_FamilyProxyActivation.IsProxy1 = IsProxy1
    End Sub

#End Region

#Region " Helpers "

    ''' <summary>
    ''' Each call clears the field's earlier errors and re-adds only the current ones, so errors
    ''' never pile up. With validation off it does nothing and leaves existing errors in place.
    ''' </summary>
    Private Sub Validate(ByVal propertyName As String)

        If Not IsValidationActive Then Exit Sub

        Dim errorMessage As String = String.Empty
        ClearValidationErrors(propertyName)

        If (String.Equals(propertyName, "LastName")) Then
            If String.IsNullOrEmpty(m_Proxy.LastName) Then
                AddValidationError(propertyName, String.Format(m_ProxyTypeErrorText + StringTable.Proxy.ValidationErrorMessages.ProxyLastNameRequired, GetProxyString), MessageType.Erratum)
            End If
        ElseIf (String.Equals(propertyName, "FirstName")) Then
            If String.IsNullOrEmpty(m_Proxy.FirstName) Then
                AddValidationError(propertyName, String.Format(m_ProxyTypeErrorText + StringTable.Proxy.ValidationErrorMessages.ProxyFirstNameRequired, GetProxyString), MessageType.Erratum)
            End If
        ElseIf (String.Equals(propertyName, "AssignedDate")) Then
            If Not AssignedDate Is Nothing Then
                errorMessage = String.Empty
                ' An unsaved activation (ID 0) may not start before today. A saved one may not
                ' move before its loaded assigned date, and the assigned date may not come after
                ' the active date.
                If FamilyProxyActivation.ID = 0 AndAlso AssignedDate.Value.Date < TormevoDate.Today.Date Then
                    AddValidationError(propertyName, String.Format(StringTable.Proxy.ValidationErrorMessages.NotValidWithTodayDate, GetProxyString + " Assigned Date"), MessageType.Erratum)
                ElseIf AssignedDate.Value.Date < m_CurrentAssignedDate Then
                    AddValidationError(propertyName, String.Format("Please enter {0} greater than or equal to previous assigned date ({1}).", GetProxyString + " Assigned Date", m_CurrentAssignedDate.ToShortDateString), MessageType.Erratum)
                ElseIf Not ActiveDate Is Nothing AndAlso AssignedDate.Value > ActiveDate.Value Then
                    AddValidationError(propertyName, String.Format(StringTable.Proxy.ValidationErrorMessages.ProxyAssignedDateMustBeLessThanOrEqualToActiveDate, GetProxyString), MessageType.Erratum)
                End If
            Else
                AddValidationError(propertyName, m_ProxyTypeErrorText + GetProxyString + " " + StringTable.Proxy.ValidationErrorMessages.AssignedDateRequired, MessageType.Erratum)
            End If
        ElseIf (String.Equals(propertyName, "ActiveDate")) Then
            If Not ActiveDate Is Nothing Then
                errorMessage = String.Empty
                Dim ToDayDate As DateTime = TormevoDate.Today.Date
                ' Upper bound is today plus one year, and reaching it is already an error. For
                ' example, with today T, an active date of T plus 12 months fails and T plus 11
                ' months passes.
                Dim OneYearFromActiveDate As DateTime = ToDayDate.AddYears(1)
                Dim activeDay As New Date(ActiveDate.Value.Year, ActiveDate.Value.Month, ActiveDate.Value.Day)
                ' For an unsaved activation, active dates before today fail; for a saved one,
                ' dates before the loaded active date fail. The one-year check below runs in
                ' either case, so two errors can be added.
                If FamilyProxyActivation.ID = 0 AndAlso activeDay < ToDayDate Then
                    AddValidationError(propertyName, String.Format(StringTable.Proxy.ValidationErrorMessages.NotValidWithTodayDate, GetProxyString + " Active Date"), MessageType.Erratum)
                ElseIf activeDay < m_CurrentActiveDate Then
                    AddValidationError(propertyName, String.Format("Please enter {0} greater than or equal to previous active date ({1}).", GetProxyString + " Active Date", m_CurrentActiveDate.ToShortDateString), MessageType.Erratum)
                End If

                If activeDay >= OneYearFromActiveDate Then
                    AddValidationError(propertyName, String.Format("{0} Active date should not be greater than a year from Today's date.", GetProxyString), MessageType.Erratum)
                End If
            Else
                AddValidationError(propertyName, m_ProxyTypeErrorText + GetProxyString + " " + StringTable.Proxy.ValidationErrorMessages.ActiveDateRequired, MessageType.Erratum)
            End If
        ElseIf (String.Equals(propertyName, "InactiveDate")) Then
            ' Checked only when both dates exist; a missing inactive date is allowed. The bounds
            ' run from the active date, not from today, despite the local variable's name.
            If Not InactiveDate Is Nothing AndAlso Not ActiveDate Is Nothing Then
                errorMessage = String.Empty
                Dim ToDayDate As DateTime = ActiveDate.Value.Date
                Dim OneYearFromActiveDate As DateTime = ToDayDate.AddYears(1)
                Dim inactiveDay As DateTime = New Date(InactiveDate.Value.Year, InactiveDate.Value.Month, InactiveDate.Value.Day)
                ' Past active date plus one year, the limit becomes the latest end date of any
                ' active certification among the family's living individuals. For example, with
                ' active date D and inactive date D plus 14 months: an end date of D plus 18
                ' months allows it, D plus 13 months gives an error citing that date, and D plus
                ' 10 months gives the one-year message.
                If inactiveDay > OneYearFromActiveDate Then
                    Dim enumerateIndividuals = ParticipantServicesNavigationManager.Current.CurrentFamily.LivingIndividuals
                    Dim latestExpirationDate As Date? = Nothing

                    'Get the individual who has the latest expiration date of their certification.
                    For Each individual As Individual In enumerateIndividuals
                        Dim certification = individual.ActiveCertification
                        If certification IsNot Nothing Then
                            ' First certification found seeds the maximum; later ones replace it
                            ' only when they end later.
                            If latestExpirationDate Is Nothing Then latestExpirationDate = certification.EndDate
                            If latestExpirationDate < certification.EndDate Then latestExpirationDate = certification.EndDate
                        End If
                    Next

                    'Display background red if certification is not available.
                    If latestExpirationDate Is Nothing Then
                        AddValidationError(propertyName, String.Format("{0} Inactive date should not be greater than a year from Active date.", GetProxyString), MessageType.Erratum)
                        Return
                    End If

                    If inactiveDay > latestExpirationDate Then
                        If latestExpirationDate > OneYearFromActiveDate Then
                            AddValidationError(propertyName, String.Format("{0} Inactive date should not be greater than {1}.", GetProxyString, latestExpirationDate.Value.ToShortDateString), MessageType.Erratum)
                        Else
                            AddValidationError(propertyName, String.Format("{0} Inactive date should not be greater than a year from Active date.", GetProxyString), MessageType.Erratum)
                        End If
                    End If
                ElseIf inactiveDay < ToDayDate Then
                    AddValidationError(propertyName, String.Format("Please enter {0} Inactive date greater than or equal to Active date.", GetProxyString), MessageType.Erratum)
                End If
            End If

        ElseIf (String.Equals(propertyName, "DateOfBirth")) Then
            ' Date of birth is required; a future date and any date rejected by ValidateDate each
            ' add an error.
            If Not m_Proxy.DateOfBirth Is Nothing Then
                If TormevoDate.Today.Date < m_Proxy.DateOfBirth Then
                    AddValidationError(propertyName, GetProxyString + " " + StringTable.Participant.ValidationErrorMessages.DateOfBirth.NotValidWithTodayDate, MessageType.Erratum)
                End If

                If Not Validations.ValidateDate(m_Proxy.DateOfBirth.Value, errorMessage) Then
                    AddValidationError(propertyName, GetProxyString + " " + errorMessage, MessageType.Erratum)
                End If

            Else
                AddValidationError(propertyName, GetProxyString + " " + StringTable.Participant.ValidationErrorMessages.DateOfBirth.Required, MessageType.Erratum)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Assigns each field to its own value so its setter runs validation for fields the user never
    ''' touched. The name setters also run CheckProxy2Required, which for the second proxy can
    ''' change validation and dates.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        If Not IsValidationActive Then
            Exit Sub
        End If

        If (Not HasBeenValidated("LastName")) Then LastName = m_Proxy.LastName
        If (Not HasBeenValidated("FirstName")) Then FirstName = m_Proxy.FirstName
        If (Not HasBeenValidated("AssignedDate")) Then AssignedDate = m_Proxy.AssignedDate
        If (Not HasBeenValidated("ActiveDate")) Then ActiveDate = m_FamilyProxyActivation.ActiveDate
        If (Not HasBeenValidated("InactiveDate")) Then InactiveDate = m_FamilyProxyActivation.InactiveDate
        If (Not HasBeenValidated("DateOfBirth")) Then DateOfBirth = m_Proxy.DateOfBirth
    End Sub

#End Region

#Region " Methods "

    Public Function Save() As Boolean
        ' Comment thread is saved first so a newly created thread ID is on the proxy before the
        ' activation is inserted or updated.
        If ProxyThreadedCommentsVM.PageIsDirty Then
            If m_ProxyThreadedCommentsVM.SaveCommentThread(False) Then
                m_Proxy.CommentThreadID = m_ProxyThreadedCommentsVM.CommentThreadID
            End If
        End If
        If (m_FamilyProxyActivation.ID = 0) Then
            ' Add returns the new ID, and 0 means the insert failed; the ID is stored so the next
            ' Save updates instead of inserting again.
            Dim newID As Integer = m_FamilyProxyActivation.AddFamilyProxyActivation
            If newID <> 0 Then
                m_FamilyProxyActivation.ID = newID
                Return True
            Else
                Return False
            End If
        Else
            Return m_FamilyProxyActivation.UpdateFamilyProxyActivation
        End If

    End Function

    Public Function UpdateInactiveDate() As Boolean
        ' Unsaved activation has nothing to update yet, so it counts as success.
        If (m_FamilyProxyActivation.ID <> 0) Then
            Return m_FamilyProxyActivation.UpdateInactiveDate
        End If

        Return True
    End Function
#End Region

#Region "Commands"

    Public ReadOnly Property AddNewProxyCommand() As ICommand
        Get
            ' Each read returns a new RelayCommand bound to the handler.
            Return New RelayCommand(AddressOf OnAddNew)
        End Get
    End Property

    Public ReadOnly Property ReactivateProxyCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnReactivate)
        End Get
    End Property


#End Region

#Region "Command handlers"
    ''' <summary>
    ''' Replaces the proxy and activation with blank ones for the same family and slot, carrying
    ''' over the old inactive date. The old comment view model is detached and dropped so the next
    ''' read builds one for the new proxy.
    ''' </summary>
    Public Sub OnAddNew(ByVal param As Object)
        m_UpdatedInactiveDate = InactiveDate

        m_Proxy = New Proxy
        If m_ProxyThreadedCommentsVM IsNot Nothing Then
            RemoveHandler m_ProxyThreadedCommentsVM.CommentAdded, AddressOf NotifyProxyThreadedCommentsUpdated
            RemoveHandler m_ProxyThreadedCommentsVM.CommentEdited, AddressOf NotifyProxyThreadedCommentsUpdated
            RemoveHandler m_ProxyThreadedCommentsVM.CommentDeleted, AddressOf NotifyProxyThreadedCommentsUpdated
            m_ProxyThreadedCommentsVM = Nothing
        End If
        Dim FamilyID As Integer = m_FamilyProxyActivation.FamilyID
        Dim IsProxy1 As Boolean = m_FamilyProxyActivation.IsProxy1
        m_FamilyProxyActivation = New FamilyProxyActivation(Nothing, m_Proxy, IsProxy1)
        ' Only the first proxy gets today's assigned and active dates up front; the second waits
        ' until a name is entered.
        If Me.IsProxy1 Then
            m_Proxy.AssignedDate = TormevoDate.Today
            m_FamilyProxyActivation.ActiveDate = TormevoDate.Today
        End If
        m_FamilyProxyActivation.FamilyID = FamilyID
        m_FamilyProxyActivation.UpdatedInactiveDate = m_UpdatedInactiveDate
        ReasonInactivated = Nothing

        IsAddNewOrResetProxyVisible = False
        If Not IsProxy1 Then
            IsValidationActive = False
        End If

        ' Every validated field is re-raised because the bound objects were swapped without going
        ' through the setters.
        RaisePropertyChanged(m_PropertiesToValidate)
        RaisePropertyChanged("ProxyThreadedCommentsVM")
    End Sub

    ''' <summary>
    ''' Keeps the same proxy but resets the activation ID to 0, so Save inserts a new activation
    ''' starting today. With ID 0, Validate now rejects assigned or active dates before today.
    ''' </summary>
    Public Sub OnReactivate(ByVal param As Object)
        m_UpdatedInactiveDate = InactiveDate

        m_FamilyProxyActivation.Proxy.AssignedDate = TormevoDate.Today
        m_FamilyProxyActivation.ActiveDate = TormevoDate.Today

        m_FamilyProxyActivation.ID = 0
        m_FamilyProxyActivation.InactiveDate = Nothing
        m_FamilyProxyActivation.UpdatedInactiveDate = m_UpdatedInactiveDate
        ReasonInactivated = Nothing
        IsAddNewOrResetProxyVisible = False
        PageIsDirty = True
        RaisePropertyChanged("ActiveDate", "InactiveDate", "ReasonInactivated", "AssignedDate")
    End Sub

    ''' <summary>
    ''' Only for a saved proxy with no inactive date; going through the property applies dirty
    ''' tracking, validation and the add/reset check.
    ''' </summary>
    Public Sub DeactivateProxy()
        If InactiveDate Is Nothing AndAlso m_Proxy.ID <> 0 Then
            InactiveDate = TormevoDate.Today
        End If
    End Sub

    Public Sub ClearAdornerEffect()
        RaisePropertyChanged(m_PropertiesToValidate)
    End Sub

    ''' <summary>
    ''' For the second proxy, names decide whether it is in use: both empty turns validation off and
    ''' blanks its data, and any name turns validation on and fills default dates.
    ''' </summary>
    Private Sub CheckProxy2Required()
        If Not IsProxy1 Then
            If String.IsNullOrEmpty(FirstName) AndAlso String.IsNullOrEmpty(LastName) Then
                IsValidationActive = False
                UninitializeProxy()
            Else
                IsValidationActive = True
                InitializeProxyDates()
            End If
        End If
    End Sub

    Public Sub InitializeProxyDates()
        ' Defaults are filled only while at least one name is still empty, so typing the first
        ' name sets them and finishing the second leaves them alone. The inactive date becomes the
        ' assigned date plus one year, which equals the one-year limit Validate allows, so it
        ' passes.
        If String.IsNullOrEmpty(FirstName) OrElse String.IsNullOrEmpty(LastName) Then
            ActiveDate = TormevoDate.Today
            If Not AssignedDate.HasValue Then AssignedDate = TormevoDate.Today
            InactiveDate = AssignedDate.Value.AddYears(1)
        End If
    End Sub

    Public Sub UninitializeProxy()
        ' Guards skip the name setters when a name is already empty, so a call from
        ' CheckProxy2Required does not re-enter it. IsEBAModified is reset last because the
        ' setters above can set it.
        If Not String.IsNullOrEmpty(FirstName) Then FirstName = String.Empty
        If Not String.IsNullOrEmpty(LastName) Then LastName = String.Empty
        MiddleName = String.Empty
        ReasonInactivated = Nothing
        ActiveDate = Nothing
        AssignedDate = Nothing
        InactiveDate = Nothing
        IsEBAModified = False
    End Sub

#End Region

#Region " Private Members "

    Private m_Proxy As Proxy
    Private m_IsProxy1 As Boolean


    Private m_IsAddNewOrResetProxyVisible As Boolean = False
    Private m_IsEBAModified As Boolean
#End Region

#Region " Comments "

    ''' <summary>
    ''' Handles add, edit and delete events from the comment thread view model.
    ''' </summary>
    Private Sub NotifyProxyThreadedCommentsUpdated(commentItem As CommentItem)
        'Mark dirty in case comment was added before ThreadedComments control saved the first comment and the page closed.
        If m_ProxyThreadedCommentsVM IsNot Nothing AndAlso Not m_ProxyThreadedCommentsVM.PageIsDirty Then
            Me.PageIsDirty = True
        End If
    End Sub

#End Region

End Class
