' Backs a screen for issuing a new ID card, either to a member of a family or to a single foster
' individual. The constructor chosen sets the mode: each one loads the existing card issuances for
' its family or individual into m_CardIssuanceList. PopulateMembers then builds the selectable
' member list from that data, enabling only members with no issued card. The save command
' validates the card number, and the member choice outside foster mode, then raises
' SaveButtonPressed. The cancel command resets the inputs. PopulateMembers needs the family
' constructor, because the foster constructor leaves m_Family as Nothing.
Imports System.Collections.ObjectModel
Imports Tormevo.Model
Imports Tormevo.Framework
Imports Tormevo.Framework.ViewModels

Public Class IssueNewIDCardVM
    Inherits ViewModelBase

#Region "Members and Properties"

    ''' <summary>
    ''' Set only by the family constructor; PopulateMembers reads every role from it.
    ''' </summary>
    Protected m_Family As Family
    Private m_ShowPopup As Boolean
    ''' <summary>
    ''' Loaded once in a constructor and read by the foster check and both Determine methods; it
    ''' stays Nothing when the constructor argument is Nothing, and a For Each over it would then
    ''' throw.
    ''' </summary>
    Private m_CardIssuanceList As IList(Of CardIssuance)
    ''' <summary>
    ''' Being Shared, this one field serves every instance of the class, and each constructor given
    ''' a non-null argument replaces it.
    ''' </summary>
    Private Shared m_CardIssuance As CardIssuance
    Private m_CardNumber As String
    ''' <summary>
    ''' Rebuilt from scratch on each PopulateMembers call; bound to the view as the member choices.
    ''' </summary>
    Private m_ApplicableMembersList As ObservableCollection(Of IDCardMemberVM)
    Private m_SelectedMember As IDCardMemberVM
    Private m_IsValidationActive As Boolean = True
    Private ReadOnly m_PropertiesToValidate As String() = {"CardNumber", "SelectedMember"}
    Private m_IsCertified As Boolean
    ''' <summary>
    ''' Starts True; PopulateMembers sets it False as soon as it finds an enabled entry, and the
    ''' shown code never sets it back.
    ''' </summary>
    Private m_DoAllMemebersHaveCard As Boolean = True
    ''' <summary>
    ''' Scratch list that each Determine method replaces before a lookup, holding only issuances of
    ''' one kind.
    ''' </summary>
    Private m_ActiveMemberList As IList(Of CardIssuance)

    'Foster Child Memebers 
    Protected m_FosterIndividual As Individual
    Private m_VisiableFoster As Boolean = False
    Private m_FosterIndividualName As String
    ''' <summary>
    ''' Becomes True when CheckCardAlreadyIssuesToFosterChild finds a foster issuance; nothing in
    ''' the shown code resets it.
    ''' </summary>
    Private m_DoFosterIndividualHaveCard As Boolean = False

    ''' <summary>
    ''' OnIssueNewCardSave raises this only when validation passes; the class stores nothing itself.
    ''' </summary>
    Public Event SaveButtonPressed()
    Public Property ShowPopup As Boolean
        Get
            Return Me.m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            Me.m_ShowPopup = value
            Me.RaisePropertyChanged("ShowPopup")
        End Set
    End Property


    ''' <summary>
    ''' The setter clears old errors and trims, and marks the page dirty only if the trimmed value
    ''' differs. VB string comparison treats Nothing as "", so setting "" over Nothing leaves
    ''' PageIsDirty unchanged, and so does " 123 " over "123".
    ''' </summary>
    Public Property CardNumber As String
        Get
            Return m_CardNumber
        End Get
        Set(ByVal Value As String)
            ClearValidationErrors("CardNumber")
            If Value IsNot Nothing Then
                Value = Value.Trim()
            End If
            If m_CardNumber <> Value Then
                Me.PageIsDirty = True
            End If
            m_CardNumber = Value
            RaisePropertyChanged("CardNumber")
        End Set
    End Property
    ''' <summary>
    ''' Unlike CardNumber, this marks the page dirty even when the same member is set again.
    ''' </summary>
    Public Property SelectedMember As IDCardMemberVM
        Get
            Return m_SelectedMember
        End Get
        Set(ByVal Value As IDCardMemberVM)
            ClearValidationErrors("SelectedMember")
            m_SelectedMember = Value
            Me.PageIsDirty = True
            RaisePropertyChanged("SelectedMember")
        End Set
    End Property
    Public Property ApplicableMembersList As ObservableCollection(Of IDCardMemberVM)
        Get
            Return m_ApplicableMembersList
        End Get
        Set(ByVal value As ObservableCollection(Of IDCardMemberVM))
            m_ApplicableMembersList = value
            RaisePropertyChanged("ApplicableMembersList")
        End Set
    End Property

    Public Property VisiableFoster As Boolean
        Get
            Return m_VisiableFoster
        End Get

        Set(ByVal Value As Boolean)
            m_VisiableFoster = Value
            RaisePropertyChanged("VisiableFoster")

        End Set
    End Property
    Public ReadOnly Property FosterIndividualName As String
        Get
            Return Me.m_FosterIndividualName
        End Get
    End Property
#End Region

    ''' <summary>
    ''' The family mode constructor; a Nothing family leaves the issuance list unset.
    ''' </summary>
    Public Sub New(ByVal Family As Family, ByVal IsFoster As Boolean)
        m_Family = Family
        If Not m_Family Is Nothing Then
            m_CardIssuance = New CardIssuance
            m_CardIssuanceList = m_CardIssuance.GetCardIssuances(m_Family.ID)
        End If
        m_VisiableFoster = IsFoster
        Me.ListenforErrorChanges = True
        Me.PageIsDirty = False
    End Sub
    ''' <summary>
    ''' The foster mode constructor; m_Family stays Nothing here, so calling PopulateMembers on this
    ''' instance would throw on its first access to m_Family.
    ''' </summary>
    Public Sub New(ByVal Individual As Individual, ByVal IsFoster As Boolean)
        m_FosterIndividual = Individual
        If Not m_FosterIndividual Is Nothing Then
            m_CardIssuance = New CardIssuance
            m_CardIssuanceList = m_CardIssuance.GetFosterCardIssuances(m_FosterIndividual.ID)
        End If
        m_VisiableFoster = IsFoster
        m_FosterIndividualName = If(m_FosterIndividual Is Nothing, Nothing, m_FosterIndividual.FullName)
        Me.ListenforErrorChanges = True
        Me.PageIsDirty = False
    End Sub

    Private m_IsCustomContentOpen As Boolean

    Public Property IsCustomContentOpen As Boolean
        Get
            Return m_IsCustomContentOpen
        End Get

        Set(ByVal value As Boolean)
            m_IsCustomContentOpen = value
            RaisePropertyChanged("IsCustomContentOpen")
        End Set
    End Property

#Region "Delegate Command Methods"

    ''' <summary>
    ''' Each read builds a new RelayCommand bound to the save handler.
    ''' </summary>
    Public ReadOnly Property BPSaveCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnIssueNewCardSave)
        End Get
    End Property


    ''' <summary>
    ''' Runs every check before deciding, so all errors show at once. The duplicate lookup runs only
    ''' for a non-empty number, so a blank number gets only the required error.
    ''' </summary>
    Private Sub OnIssueNewCardSave(ByVal param As Object)
        If String.IsNullOrEmpty(Me.CardNumber) Then
            Me.AddValidationError("CardNumber", StringTable.IDCardIssuance.CardNumberRequired, MessageType.Erratum)
            RaisePropertyChanged("CardNumber")
        Else
            Dim IsDuplicate As Boolean
            IsDuplicate = CardIssuance.IsCardNumberAlreadyUsed(CardNumber, 7)
            If IsDuplicate Then
                Me.AddValidationError("CardNumber", StringTable.EBTCardIssuance.ValidationErrorMessages.IsDuplicateCardNumber, MessageType.Erratum)
                RaisePropertyChanged("CardNumber")
            End If

            Model.Item.GetItemByProductType(CardNumber, 7)
        End If
        ' In foster mode there is no member list to choose from, so the member check is skipped.
        If (m_VisiableFoster = False) Then
            If Me.SelectedMember Is Nothing Then
                Me.AddValidationError("SelectedMember", StringTable.IDCardIssuance.FamilyMemberRequired, MessageType.Erratum)
                RaisePropertyChanged("SelectedMember")
            End If
        End If

        ' IsValid reflects every error added above, so the summary shows exactly when the save is
        ' refused.
        Me.IsValidationErrorSummaryVisible = Not IsValid
        If (Me.IsValid) Then
            RaiseEvent SaveButtonPressed()
        End If
    End Sub


    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnIssueNewCardCancel)
        End Get
    End Property

    ''' <summary>
    ''' The properties are cleared through their setters so that their validation errors are cleared
    ''' too. Those setters mark the page dirty, for example SelectedMember = Nothing, so PageIsDirty
    ''' must be reset after them.
    ''' </summary>
    Private Sub OnIssueNewCardCancel(ByVal param As Object)
        SelectedMember = Nothing
        CardNumber = Nothing
        ShowPopup = False
        Me.PageIsDirty = False
        Me.IsCustomContentOpen = False
    End Sub

    ''' <summary>
    ''' Returns True if any loaded issuance has a FosterIndividualID. Because the flag is kept in a
    ''' field, a True result stays True on later calls.
    ''' </summary>
    Public Function CheckCardAlreadyIssuesToFosterChild() As Boolean
        Dim CardIssuance As CardIssuance
        For Each CardIssuance In m_CardIssuanceList
            If CardIssuance.FosterIndividualID.HasValue Then
                m_DoFosterIndividualHaveCard = True
            End If
        Next
        Return m_DoFosterIndividualHaveCard
    End Function
    ''' <summary>
    ''' For each role that is present, it looks for an existing issuance with that person's ID and
    ''' adds an entry that is enabled only if none is found. A proxy counts only when its
    ''' FamilyProxy link exists and is active. It returns True when no entry is enabled.
    ''' </summary>
    Public Function PopulateMembers() As Boolean
        Me.ApplicableMembersList = New ObservableCollection(Of IDCardMemberVM)()
        If m_Family.ParentGuardian1 IsNot Nothing Then
            Dim IsEnabled As Boolean = False
            Dim CardIssuance As CardIssuance
            Dim Content As String
            ' The active list is rebuilt here because a proxy branch may have replaced it with
            ' proxy issuances; each role must search the list of its own kind.
            DetermineParentGuardianCareTaker()
            ' FirstOrDefault gives Nothing when no issuance matches this person's ID, and that is
            ' the only case that enables the entry.
            CardIssuance = m_ActiveMemberList.[Select](Function(_Item) _Item).Where(Function(_Item) _Item.ParentGuardianCareTaker.ID = m_Family.ParentGuardian1.ID).FirstOrDefault()
            If CardIssuance Is Nothing Then
                IsEnabled = True
            End If
            Content = m_Family.ParentGuardian1.FirstName & " " & m_Family.ParentGuardian1.LastName & " (Parent/Guardian1)"
            AddApplicableMember(IsEnabled, Content, m_Family.ParentGuardian1, Nothing)

        End If
        If m_Family.ParentGuardian2 IsNot Nothing Then
            Dim IsEnabled As Boolean = False
            Dim CardIssuance As CardIssuance
            Dim Content As String
            DetermineParentGuardianCareTaker()
            CardIssuance = m_ActiveMemberList.[Select](Function(_Item) _Item).Where(Function(_Item) _Item.ParentGuardianCareTaker.ID = m_Family.ParentGuardian2.ID).FirstOrDefault()
            If CardIssuance Is Nothing Then
                IsEnabled = True
            End If
            Content = m_Family.ParentGuardian2.FirstName & " " & m_Family.ParentGuardian2.LastName & " (Parent/Guardian2)"
            AddApplicableMember(IsEnabled, Content, m_Family.ParentGuardian2, Nothing)
        End If
        If m_Family.FamilyProxy1 IsNot Nothing AndAlso m_Family.Proxy1 IsNot Nothing AndAlso m_Family.FamilyProxy1.IsActive = True Then
            Dim IsEnabled As Boolean = False
            Dim CardIssuance As CardIssuance
            Dim Content As String
            ' It switches the scratch list to proxy issuances before matching on Proxy.ID.
            DetermineProxy()
            CardIssuance = m_ActiveMemberList.[Select](Function(_Item) _Item).Where(Function(_Item) _Item.Proxy.ID = m_Family.Proxy1.ID).FirstOrDefault()
            If CardIssuance Is Nothing Then
                IsEnabled = True
            End If
            Content = m_Family.Proxy1.FirstName & " " & m_Family.Proxy1.LastName & " (Proxy1)"
            AddApplicableMember(IsEnabled, Content, Nothing, m_Family.Proxy1)
        End If
        If m_Family.FamilyProxy2 IsNot Nothing AndAlso m_Family.Proxy2 IsNot Nothing AndAlso m_Family.FamilyProxy2.IsActive = True Then
            Dim IsEnabled As Boolean = False
            Dim CardIssuance As CardIssuance
            Dim Content As String
            DetermineProxy()
            CardIssuance = m_ActiveMemberList.[Select](Function(_Item) _Item).Where(Function(_Item) _Item.Proxy.ID = m_Family.Proxy2.ID).FirstOrDefault()
            If CardIssuance Is Nothing Then
                IsEnabled = True
            End If
            Content = m_Family.Proxy2.FirstName & " " & m_Family.Proxy2.LastName & " (Proxy2)"
            AddApplicableMember(IsEnabled, Content, Nothing, m_Family.Proxy2)
        End If

        ' The caretaker is matched against the same parent/guardian/caretaker issuances as the
        ' guardians.
        If m_Family.CareTaker IsNot Nothing Then
            Dim IsEnabled As Boolean = False
            Dim CardIssuance As CardIssuance
            Dim Content As String
            DetermineParentGuardianCareTaker()
            CardIssuance = m_ActiveMemberList.[Select](Function(_Item) _Item).Where(Function(_Item) _Item.ParentGuardianCareTaker.ID = m_Family.CareTaker.ID).FirstOrDefault()

            If CardIssuance Is Nothing Then
                IsEnabled = True
            End If
            Content = m_Family.CareTaker.FirstName & " " & m_Family.CareTaker.LastName & " (CareTaker)"
            AddApplicableMember(IsEnabled, Content, m_Family.CareTaker, Nothing)
        End If

        ' For example, if Parent/Guardian1 already has a card and Parent/Guardian2 does not, the
        ' second entry is enabled, the flag becomes False, and the method returns False.
        For Each item As IDCardMemberVM In ApplicableMembersList
            If item.IsEnabled = True Then
                m_DoAllMemebersHaveCard = False
                Exit For
            End If
        Next
        RaisePropertyChanged("ApplicableMembersList")
        ' AddApplicableMember builds each entry in m_SelectedMember directly. Clearing it here
        ' through the field leaves nothing selected and raises the change without marking the
        ' page dirty.
        ClearValidationErrors("SelectedMember")
        m_SelectedMember = Nothing
        RaisePropertyChanged("SelectedMember")
        Return m_DoAllMemebersHaveCard
    End Function
    ''' <summary>
    ''' Each entry starts unselected and carries either a ParentGuardianCareTaker or a Proxy, with
    ''' the other one Nothing, so save handlers can tell which role was picked.
    ''' </summary>
    Private Sub AddApplicableMember(ByVal IsEnabled As Boolean, ByVal Content As String, ByVal _ParentGuardianCareTaker As ParentGuardianCareTaker, ByVal _Proxy As Proxy)
        m_SelectedMember = New IDCardMemberVM()
        m_SelectedMember.IsEnabled = IsEnabled
        m_SelectedMember.IsSelected = False
        m_SelectedMember.Content = Content
        m_SelectedMember.ParentGuardianCareTaker = _ParentGuardianCareTaker
        m_SelectedMember.Proxy = _Proxy
        Me.ApplicableMembersList.Add(m_SelectedMember)
    End Sub
    ''' <summary>
    ''' Keeps only issuances with a ParentGuardianCareTakerID in a freshly allocated list, so
    ''' matches from an earlier proxy pass are never mixed in.
    ''' </summary>
    Private Sub DetermineParentGuardianCareTaker()
        m_ActiveMemberList = New List(Of CardIssuance)
        For Each CardIssuance As CardIssuance In m_CardIssuanceList
            If CardIssuance.ParentGuardianCareTakerID.HasValue Then
                m_ActiveMemberList.Add(CardIssuance)
            End If
        Next
    End Sub
    ''' <summary>
    ''' The proxy counterpart, which keeps only issuances that have a ProxyID.
    ''' </summary>
    Private Sub DetermineProxy()
        m_ActiveMemberList = New List(Of CardIssuance)
        For Each CardIssuance As CardIssuance In m_CardIssuanceList
            If CardIssuance.ProxyID.HasValue Then
                m_ActiveMemberList.Add(CardIssuance)
            End If
        Next
    End Sub
#End Region
End Class
