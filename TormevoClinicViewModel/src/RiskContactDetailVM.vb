' Wraps one risk contact detail record for display and editing. It derives read-only columns such
' as the method code, delete availability, last-modified user and high-risk text from the record's
' risk factor assignment type and its nullable CPA override flag. Most getters read through
' RiskContactDetail and its RiskFactor, so both must be set before those getters run. The comments
' view model is created on first access and listens to comment add, edit and delete events, so
' unsaved comment changes mark this view model's page dirty. Shared functions turn assigned
' records or available risk factors into lists of these view models.
Imports Tormevo.Model
Imports Tormevo.Framework

Public Class RiskContactDetailVM
    Inherits ViewModelBase
#Region "Delegates"
    Public Delegate Sub NotifySelectionChanged()


#End Region
#Region "PrivateVariable"
    ''' <summary>
    ''' Wrapped model record. Both constructors assign it, and the getters below dereference it
    ''' without a Nothing check.
    ''' </summary>
    Private m_RiskContactDetail As Tormevo.Model.RiskContactDetail
    Private m_IsCommentVisible As Boolean
    Private m_IsHighRisk As Boolean
    Private m_Comment As String
    Private m_IsSelected As Boolean
    ''' <summary>
    ''' Stays Nothing until the ThreadedCommentsVM getter first runs, which is why
    ''' NotifyThreadedCommentsUpdated checks it.
    ''' </summary>
    Private m_ThreadedCommentsVM As ThreadedComments
#End Region
#Region "NotificationProperties"
    Public Property IsSelected() As Boolean
        Get
            Return m_IsSelected
        End Get
        Set(ByVal value As Boolean)
            ' Assigning the value already held returns early, so it neither marks the page dirty
            ' nor raises a notification.
            If m_IsSelected = value Then Return
            ' A real change in selection counts as an edit of the page.
            PageIsDirty = True
            m_IsSelected = value
            RaisePropertyChanged("IsSelected")
        End Set
    End Property

    Public Property RiskContactDetail As Model.RiskContactDetail
        Get
            Return m_RiskContactDetail
        End Get
        Set(value As Model.RiskContactDetail)
            m_RiskContactDetail = value
            RaisePropertyChanged("RiskContactDetail")
        End Set
    End Property
    Public ReadOnly Property ID As Integer
        Get
            Return m_RiskContactDetail.ID
        End Get
    End Property


    Public ReadOnly Property IsCPAAssigned As Boolean
        Get
            ' True for CPA assignment, and for Both or Override only when HasCPAOverridden holds
            ' True. A Nothing override flag counts as False, so Both with HasCPAOverridden Nothing
            ' gives False.
            If Me.RiskContactDetail.RiskFactor.RiskFactorAssignmentTypeID = RiskFactorAssignmentType.CPA OrElse (Me.RiskContactDetail.RiskFactor.RiskFactorAssignmentTypeID = RiskFactorAssignmentType.Both AndAlso Me.RiskContactDetail.HasCPAOverridden.HasValue AndAlso Me.RiskContactDetail.HasCPAOverridden.Value) OrElse (Me.RiskContactDetail.RiskFactor.RiskFactorAssignmentTypeID = RiskFactorAssignmentType.Override AndAlso Me.RiskContactDetail.HasCPAOverridden.HasValue AndAlso Me.RiskContactDetail.HasCPAOverridden.Value) Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property IsDeleteAvailable As Boolean
        Get
            ' A saved record (ID above zero) with risk code "503" can always be deleted. Other
            ' saved records need a non-System assignment and a contact not locked after
            ' certification.
            If RiskContactDetail.ID > 0 Then
                If RiskContactDetail.RiskFactor.RiskCode.Code = "503" Then
                    Return True
                Else
                    If RiskContactDetail.RiskFactor.RiskFactorAssignmentTypeID <> RiskFactorAssignmentType.System AndAlso Not RiskContactDetail.RiskContact.IsLockedAfterCertification Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Else
                ' An unsaved record (ID zero or less) only needs a non-System assignment; the
                ' certification lock is not consulted.
                If RiskContactDetail.RiskFactor.RiskFactorAssignmentTypeID <> RiskFactorAssignmentType.System Then
                    Return True
                Else
                    Return False
                End If
            End If

        End Get

    End Property

    Public ReadOnly Property Method As String
        Get
            ' Maps the assignment type to a three-letter code. Any other value falls through to an
            ' empty string.
            Select Case Me.RiskContactDetail.RiskFactor.RiskFactorAssignmentTypeID
                Case Model.RiskFactorAssignmentType.Override
                    Return "OVR"
                Case Model.RiskFactorAssignmentType.Both
                    Return "BTH"
                Case Model.RiskFactorAssignmentType.CPA
                    Return "CPA"
                Case Model.RiskFactorAssignmentType.System
                    Return "SYS"
            End Select
            Return String.Empty
        End Get
    End Property

    'Risk Code Details. Add Risk Factor Column
    Public Property RiskFactor As Model.RiskFactor
        Get
            Return Me.RiskContactDetail.RiskFactor
        End Get
        Set(value As Model.RiskFactor)
            ' Writes into the wrapped record, so the new factor is also seen through
            ' RiskContactDetail and by every getter that reads it.
            m_RiskContactDetail.RiskFactor = value
            Me.RaisePropertyChanged("RiskFactor")
        End Set
    End Property

    Public ReadOnly Property CommentTitle As String
        Get
            Return m_RiskContactDetail.RiskFactor.RiskCode.Code
        End Get
    End Property

    Public Property CommentThreadID As Integer?
        Get
            Return m_RiskContactDetail.CommentThreadID
        End Get
        Set(ByVal value As Integer?)
            ' Writes straight through to the model. A comments view model that was already created
            ' keeps the thread it was built with.
            m_RiskContactDetail.CommentThreadID = value
        End Set
    End Property

    Public ReadOnly Property ThreadedCommentsVM As ThreadedComments
        Get
            If m_ThreadedCommentsVM Is Nothing Then
                ' With a thread ID, the comments view model is built over a CommentThread that
                ' carries only that ID. Without one, an empty comments view model is created.
                If m_RiskContactDetail.CommentThreadID.HasValue Then
                    m_ThreadedCommentsVM = New ThreadedComments(New Model.CommentThread With {.ID = m_RiskContactDetail.CommentThreadID.Value})
                Else
                    m_ThreadedCommentsVM = New ThreadedComments()
                End If
                ' All three comment events share one handler. They are attached once, because this
                ' block runs only while the field is Nothing.
                AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
            End If

            Return m_ThreadedCommentsVM
        End Get
    End Property
    Private Sub NotifyThreadedCommentsUpdated(ByVal commentItem As CommentItem)
        ' Returns without touching the page flag when the comments view model has no unsaved
        ' changes.
        If m_ThreadedCommentsVM Is Nothing OrElse Not m_ThreadedCommentsVM.PageIsDirty Then
            Return
        End If
        'Something has changed, set the Contact IsDirtyFlag
        PageIsDirty = True
    End Sub

    Public ReadOnly Property LastModifiedUserName As String
        Get
            ' Gives "System" for System assignment, and for Both or Override when the override
            ' flag is Nothing or False. CPA and overridden Both or Override rows fall to the else
            ' branch and report a user name.
            If Me.RiskContactDetail.RiskFactor.RiskFactorAssignmentTypeID = RiskFactorAssignmentType.System OrElse (Me.RiskContactDetail.RiskFactor.RiskFactorAssignmentTypeID = RiskFactorAssignmentType.Both AndAlso (Not(Me.RiskContactDetail.HasCPAOverridden.HasValue) OrElse (Me.RiskContactDetail.HasCPAOverridden.HasValue AndAlso Not(Me.RiskContactDetail.HasCPAOverridden.Value)))) OrElse (Me.RiskContactDetail.RiskFactor.RiskFactorAssignmentTypeID = RiskFactorAssignmentType.Override AndAlso (Not(Me.RiskContactDetail.HasCPAOverridden.HasValue) OrElse (Me.RiskContactDetail.HasCPAOverridden.HasValue AndAlso Not(Me.RiskContactDetail.HasCPAOverridden.Value))) ) Then
                Return "System"
            Else
                ' Prefers the creator already loaded on the model. If only CreatedByAppUserID is
                ' known, it loads that user and stores it on the model, so later reads skip the
                ' lookup. With neither, the logged-in user's name is returned.
                If m_RiskContactDetail.CreatedByAppUser IsNot Nothing Then
                    Return m_RiskContactDetail.CreatedByAppUser.UserName
                ElseIf m_RiskContactDetail.CreatedByAppUserID > 0 Then
                    m_RiskContactDetail.CreatedByAppUser = AppUser.GetUser(m_RiskContactDetail.CreatedByAppUserID)
                    Return m_RiskContactDetail.CreatedByAppUser.UserName
                End If
                Return AppUser.LoggedInUser.UserName
            End If
        End Get
    End Property
    'Issue with Declaring Elevated Risk - Nutritional (Adult)
    Public ReadOnly Property IsHighRisk As String
        Get
            ' Returns display text rather than a Boolean: "Yes" for high-risk rows and a single
            ' space otherwise.
            If m_RiskContactDetail.IsHighRisk Then
                Return "Yes"
            End If
            'Risk Code Details. Prevent False to be displaying
            Return " "
        End Get
    End Property

    'Risk Code Details. Add Priority Level Column
    Public ReadOnly Property PriorityLevel As String
        Get

            ' Assumes both RiskFactor and its PriorityLevel are set, because neither is checked
            ' for Nothing.
            Return Me.m_RiskContactDetail.RiskFactor.PriorityLevel.Name
        End Get
    End Property
#End Region

    Public Sub New()
        ' Goes through the property so the RiskContactDetail notification fires. RiskFactor must
        ' then be assigned, as GiveAvailableRiskConactDetailVMList does, before most getters can
        ' be read.
        RiskContactDetail = New Tormevo.Model.RiskContactDetail()
    End Sub

    Public Sub New(ByVal ExistingRiskcontactDetail As Tormevo.Model.RiskContactDetail)
        RiskContactDetail = ExistingRiskcontactDetail
    End Sub

    Public Shared Function GiveAssignedRiskDetailsList(ByVal AssignedRiskContactDetails As List(Of Model.RiskContactDetail)) As ThreadSafeObservableCollection(Of RiskContactDetailVM)
        'Convert Assigned RiskCodes to RiskContactDetailVM to be Displayed.
        Dim _RiskContactDetailVMList As ThreadSafeObservableCollection(Of RiskContactDetailVM)
        _RiskContactDetailVMList = New ThreadSafeObservableCollection(Of RiskContactDetailVM)
        If AssignedRiskContactDetails.Count > 0 Then
            ' Creates one view model per record and keeps the input order. An empty list yields an
            ' empty collection.
            For Each _RCD As Model.RiskContactDetail In AssignedRiskContactDetails
                Dim _RCDvm As RiskContactDetailVM = New RiskContactDetailVM(_RCD)
                _RiskContactDetailVMList.Add(_RCDvm)
            Next
        End If
        Return _RiskContactDetailVMList
    End Function
    Public Shared Function GiveAvailableRiskConactDetailVMList(ByVal _AvailableRiskFactors As List(Of Model.RiskFactor)) As List(Of RiskContactDetailVM)
        Dim _AvailableRiskContactDetailVM As RiskContactDetailVM
        Dim _AvailableRiskContactDetailVMList As New List(Of RiskContactDetailVM)
        For Each _RiskFactor As Model.RiskFactor In _AvailableRiskFactors
            ' Each available risk factor gets a fresh, unsaved detail, so IsDeleteAvailable for
            ' these rows depends only on the assignment type.
            _AvailableRiskContactDetailVM = New RiskContactDetailVM()
            _AvailableRiskContactDetailVM.RiskFactor = _RiskFactor
            _AvailableRiskContactDetailVMList.Add(_AvailableRiskContactDetailVM)
            ' When AssignHighRisks is configured, CPA or Both factors whose risk code is high risk
            ' start with IsHighRisk True. For example, a Both factor with a high-risk code shows
            ' "Yes", while an Override factor with the same code shows " ".
            If SystemConfiguration.Current.AssignHighRisks Then
                If _AvailableRiskContactDetailVM.RiskFactor.RiskFactorAssignmentTypeID = Model.RiskFactorAssignmentType.CPA OrElse _AvailableRiskContactDetailVM.RiskFactor.RiskFactorAssignmentTypeID = Model.RiskFactorAssignmentType.Both Then
                    If _AvailableRiskContactDetailVM.RiskFactor.RiskCode.IsHighRisk Then
                        _AvailableRiskContactDetailVM.RiskContactDetail.IsHighRisk = True
                    End If
                End If
            End If
        Next
        Return _AvailableRiskContactDetailVMList
    End Function
    Public Shared Function AvailableRiskFactorList(ByVal _Individual As Individual) As List(Of Model.RiskFactor)
        Dim wicCateogry As WicCategory
        If (_Individual IsNot Nothing) Then
            ' A WIC category is derived only when an individual is given.
            wicCateogry = _Individual.GetWICCategory()
        End If
        ' Without an individual, it passes ID 0 and no date of birth. The category is passed as
        ' its integer value.
        Return Model.RiskContact.GetAvailableRiskCode(CInt(wicCateogry), If(_Individual Is Nothing, 0, _Individual.ID), If(_Individual Is Nothing, Nothing, _Individual.DateOfBirth))
    End Function
End Class
