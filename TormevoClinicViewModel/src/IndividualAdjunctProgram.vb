' View models for a grid that pairs individuals (rows) with adjunct programs (columns) and
' records, per cell, whether an individual is enrolled and whether that enrolment is verified.
' IndividualAdjunctProgramItem reads its starting state from IncomeContact.AdjunctDetails but
' never edits that list itself; instead it raises AddAdjunctDetail and RemoveAdjunctDetail for an
' owning view model to act on, and ShowOrHideAdjunctProgramVerification to open a verification
' popup. IndividualHeader derives a row's eligibility from the same IncomeContact, and
' AdjunctProgramHeader only holds a column's ID and name.
Imports Tormevo.Model

Public Class IndividualAdjunctProgramItem
    Inherits ViewModel.ViewModelBase

#Region "Private Members"

    Private m_IsSelected As Boolean
    Private m_IsVerified As Boolean
    Private m_IsSelfReportedVisible As Boolean
    ''' <summary>
    ''' Holds "S" for self-reported, "V" for verified or "" once unselected; it stays Nothing for a
    ''' cell that started without a matching detail and was never selected.
    ''' </summary>
    Private m_StatusDisplayValue As String
    Private m_IndividualID As Integer
    Private m_ProgramID As Integer
    ''' <summary>
    ''' Set only when the verification command runs; while set, its dirty state is folded into
    ''' PageIsDirty.
    ''' </summary>
    Private m_AdjunctProgramVerification As AdjunctProgramVerification
    Private m_WICCategoryID As Integer

#End Region

#Region "Events"

    Public Event AddAdjunctDetail(ByVal AdjunctDetail As AdjunctDetail)
    Public Event RemoveAdjunctDetail(ByVal IndividualID As Integer, ByVal AdjunctProgramID As Integer)
    Public Event ShowOrHideAdjunctProgramVerification(ByVal ShowOrHideOption As Boolean, ByVal AdjunctProgramVerificationVM As AdjunctProgramVerification)

#End Region

#Region "Constructor"

    ''' <summary>
    ''' The cell starts from the single AdjunctDetail matching both IDs; SingleOrDefault throws if
    ''' two details share that pair. A verified match gives selected, "V" and a hidden self-reported
    ''' marker, an unverified match gives selected, "S" and a shown marker, and no match leaves all
    ''' flags False.
    ''' </summary>
    Public Sub New(ByVal IndividualID As Integer, ByVal WICCategoryID As Integer, ByVal AdjunctProgramID As Integer, ByVal IncomeContact As IncomeContact)

        m_IndividualID = IndividualID
        m_ProgramID = AdjunctProgramID
        m_WICCategoryID = WICCategoryID

        Dim AdjunctDetail As AdjunctDetail = (From _AD As AdjunctDetail In IncomeContact.AdjunctDetails
                                            Where _AD.IndividualID = m_IndividualID _
                                            AndAlso _AD.AdjunctProgramID = m_ProgramID).SingleOrDefault()

        If AdjunctDetail IsNot Nothing Then
            m_IsSelected = True
            m_IsVerified = AdjunctDetail.IsVerified
            m_StatusDisplayValue = "S"
            m_IsSelfReportedVisible = True

            If m_IsVerified = True Then
                m_StatusDisplayValue = "V"
                m_IsSelfReportedVisible = False
            End If
        End If

        ' Clears the dirty flag so loading the existing state does not count as an edit.
        PageIsDirty = False

    End Sub

#End Region

#Region "Properties"

    Public Property IsSelected() As Boolean
        Get
            Return m_IsSelected
        End Get
        Set(ByVal value As Boolean)
            m_IsSelected = value
            PageIsDirty = True

            ' The new detail is only handed to listeners; if nothing handles AddAdjunctDetail,
            ' IncomeContact.AdjunctDetails is left unchanged.
            If m_IsSelected = True Then
                'raise an event to create an AdjunctDetail object in the VM,
                'which should trigger the related property update therein
                Dim AdjunctDetail As New AdjunctDetail
                AdjunctDetail.IndividualID = m_IndividualID
                AdjunctDetail.ctWICCategoryID = m_WICCategoryID
                AdjunctDetail.AdjunctProgramID = m_ProgramID
                AdjunctDetail.CreatedByAppUserID = AppUser.LoggedInUser.ID
                AdjunctDetail.CreatedDate = TormevoDate.Today

                RaiseEvent AddAdjunctDetail(AdjunctDetail)

                'update our local properties to show the proper status
                m_StatusDisplayValue = "S"
                IsSelfReportedVisible = True
            Else
                'changed to un-selected -- raise an event to remove the AdjunctDetail object from the list
                RaiseEvent RemoveAdjunctDetail(m_IndividualID, m_ProgramID)
                m_StatusDisplayValue = ""
                IsSelfReportedVisible = False
                ' Going through the property rather than the field also marks the page dirty and
                ' raises IsVerified's change notice; the False branch there leaves the "" status
                ' from above in place.
                IsVerified = False
            End If
            ' StatusDisplayValue has no setter, so its change notice must be raised here and in
            ' IsVerified.
            RaisePropertyChanged("IsSelected", "StatusDisplayValue")

        End Set
    End Property

    Public Property IsVerified() As Boolean
        Get
            Return m_IsVerified
        End Get
        Set(ByVal value As Boolean)
            m_IsVerified = value
            ' Setting False changes neither the status nor the self-reported marker; the
            ' IsSelected setter resets those itself when a cell is unselected.
            If m_IsVerified Then
                'once verified, mark it as non-self-reported
                IsSelfReportedVisible = False
                m_StatusDisplayValue = "V"
            End If
            PageIsDirty = True
            RaisePropertyChanged("IsVerified", "StatusDisplayValue")
        End Set
    End Property

    Public Property IsSelfReportedVisible() As Boolean
        Get
            Return m_IsSelfReportedVisible
        End Get
        Set(ByVal value As Boolean)
            m_IsSelfReportedVisible = value
            RaisePropertyChanged("IsSelfReportedVisible")
        End Set
    End Property

    Public ReadOnly Property StatusDisplayValue() As String
        Get
            Return m_StatusDisplayValue
        End Get
    End Property

    Public ReadOnly Property IndividualID() As Integer
        Get
            Return m_IndividualID
        End Get
    End Property

    Public ReadOnly Property ProgramID() As Integer
        Get
            Return m_ProgramID
        End Get
    End Property

    ''' <summary>
    ''' Dirty if either this item or its open verification popup is dirty. Setting False clears
    ''' both, while setting True marks only this item.
    ''' </summary>
    Public Overrides Property PageIsDirty As Boolean
        Get
            Return MyBase.PageIsDirty OrElse (m_AdjunctProgramVerification IsNot Nothing AndAlso m_AdjunctProgramVerification.PageIsDirty)
        End Get
        Set(value As Boolean)
            If value = False Then
                If m_AdjunctProgramVerification IsNot Nothing Then
                    m_AdjunctProgramVerification.PageIsDirty = False
                End If
            End If
            MyBase.PageIsDirty = value
        End Set
    End Property

#End Region

#Region "Commands"

    ''' <summary>
    ''' A new RelayCommand is built on each read; whether it can run depends only on the logged-in
    ''' user's access to the verification permission.
    ''' </summary>
    Public ReadOnly Property AdjunctProgramVerificationCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnAdjunctProgramVerification,
                                    Function(param) SecurityManager.HasAccess(AppPermission.Code.AdjunctProgramVerification, True))
        End Get
    End Property

    ''' <summary>
    ''' Param must be a MatrixGridCellItem whose Value is an IndividualAdjunctProgramItem, or a cast
    ''' throws. The popup is built from that cell's IDs and passed that cell as its parent, yet it
    ''' is stored on this instance, so PageIsDirty here reflects it.
    ''' </summary>
    Public Sub OnAdjunctProgramVerification(ByVal Param As Object)

        'pop up verification dialog
        Dim _MGCI As MatrixGridCellItem = DirectCast(Param, MatrixGridCellItem)
        Dim IAPParent As IndividualAdjunctProgramItem = CType(_MGCI.Value, IndividualAdjunctProgramItem)
        Dim AdjunctProgramVerificationVM As New AdjunctProgramVerification(IAPParent.IndividualID, IAPParent.ProgramID, IAPParent)

        AdjunctProgramVerificationVM.AppPermissionCode = AppPermission.Code.AdjunctProgramVerification
        m_AdjunctProgramVerification = AdjunctProgramVerificationVM

        m_AdjunctProgramVerification.AppPermissionCode = AppPermission.Code.AdjunctProgramVerification
        m_AdjunctProgramVerification.PopupTitle = "Adjunct Program Verification"
        m_AdjunctProgramVerification.ShowPopup = True
        RaiseEvent ShowOrHideAdjunctProgramVerification(True, m_AdjunctProgramVerification)

    End Sub

#End Region

End Class

''' <summary>
''' Row header for one individual; its eligibility flag is set on construction and afterwards only
''' changes when EligibilityUpdate is called.
''' </summary>
Public Class IndividualHeader
    Inherits ViewModel.ViewModelBase

#Region "Private Members"

    Private m_Name As String
    Private m_ID As Integer
    Private m_IsIndividualAdjunctEligible As Boolean

#End Region

#Region "Constructor"

    Public Sub New(ByVal IndividualID As Integer, ByVal FullName As String, ByVal IncomeContact As IncomeContact)

        m_Name = FullName
        m_ID = IndividualID
        EligibilityUpdate(IncomeContact)

    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property IndividualID() As Integer
        Get
            Return m_ID
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return m_Name
        End Get
    End Property

    Public ReadOnly Property IsIndividualAdjunctEligible() As Boolean
        Get
            Return m_IsIndividualAdjunctEligible
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Reads the IndividualID property, so m_ID must be assigned before this runs, as the
    ''' constructor does. Example: with IsAdjunctEligible True the row is eligible even with no
    ''' details at all.
    ''' </summary>
    Public Sub EligibilityUpdate(ByVal IncomeContact As IncomeContact)
        ' IsAdjunctEligible is nullable, and Nothing counts as not eligible. Only a verified
        ' detail makes an individual eligible; a self-reported one does not. The header does
        ' not refresh itself, so call this again after details change.
        m_IsIndividualAdjunctEligible = IncomeContact.IsAdjunctEligible.GetValueOrDefault() OrElse IncomeContact.AdjunctDetails.Any(Function(_AD) _AD.IndividualID = IndividualID AndAlso _AD.IsVerified)
        ' The view hears of the change even when the value stayed the same.
        RaisePropertyChanged("IsIndividualAdjunctEligible")
    End Sub

#End Region

End Class

''' <summary>
''' Plain column header. It does not inherit ViewModelBase and raises no change notices, so its name
''' and ID are fixed once constructed.
''' </summary>
Public Class AdjunctProgramHeader

#Region "Private Members"

    Private m_Name As String
    Private m_ID As Integer

#End Region

#Region "Properties"

    Public ReadOnly Property Name() As String
        Get
            Return m_Name
        End Get
    End Property

    Public ReadOnly Property ProgramID() As Integer
        Get
            Return m_ID
        End Get
    End Property

#End Region

#Region "Constructor"

    Public Sub New(ByVal AdjunctProgramID As Integer, ByVal AdjunctProgramName As String)
        m_ID = AdjunctProgramID
        m_Name = AdjunctProgramName
    End Sub

#End Region

End Class
