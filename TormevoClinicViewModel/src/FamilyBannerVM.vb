' Builds the family banner view model. It wraps each individual of a family that has header
' details into a FamilyMemberVM, orders them, and exposes either every member or only those with
' status "A" or "N". Both constructors collect members from the navigation manager's header
' details, then call SortFamilyMembers before SetViewableFamilyMembers, which sets the
' mixed-status flag read by ShowFamilyInactiveMembers and EnableToggleFamilyMembers. Setting
' SelectedFamilyMember publishes UpdateCurrentApplicantEvent unless SetSelectedFamilyMember made
' the change. When duplicate linking is enabled, the setter also recomputes the link flags that
' steer LinkedIndividualsCommand between a family jump and the duplicate-links view.
Imports System.Windows.Input

Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model

Public Class FamilyBannerVM
    Inherits ViewModelBase

    Private m_Family As Family
    ''' <summary>
    ''' Raised only around the assignment inside SetSelectedFamilyMember, so the
    ''' SelectedFamilyMember setter does not re-publish the current applicant when the selection
    ''' only follows an individual chosen elsewhere.
    ''' </summary>
    Private m_IsInternalSetSelectedFamilyMember As Boolean = False
    Private m_SelectedFamilyMember As FamilyMemberVM
    ''' <summary>
    ''' Starts empty so FamilyMembers and the Clear in ShowFamilyInactiveMembers work before any
    ''' members are loaded; the filters replace this list with a new one instead of refilling it.
    ''' </summary>
    Private m_ViewableFamilyMembers As New List(Of FamilyMemberVM)
    ''' <summary>
    ''' Stays Nothing when the constructor gets no individual or family, and stays an empty list
    ''' when the navigation manager has no header details.
    ''' </summary>
    Private m_AllFamilyMembers As IList(Of FamilyMemberVM)
    Private m_FamilyHasInactiveAndActiveMembers As Boolean
    Private m_ShowFamilyInactiveMembers As Boolean
    ''' <summary>
    ''' Shared across instances, so every banner reports the clinic of whichever family
    ''' GetFamilyHeader loaded most recently.
    ''' </summary>
    Private Shared m_ClinicName As String
    Private m_SelectedIndividualHasParent As Boolean
    Private m_SelectedIndividualHasDuplicates As Boolean
    Private m_ShowSelectedFamilyPopup As Boolean

#Region " Properties "

    Public ReadOnly Property Family As Family
        Get
            Return m_Family
        End Get
    End Property

    Public Property SelectedFamilyMember As FamilyMemberVM
        Get
            Return m_SelectedFamilyMember
        End Get
        Set(ByVal value As FamilyMemberVM)
            m_SelectedFamilyMember = value
            ' Passing Nothing recomputes the parent and duplicate flags for the newly selected
            ' member without removing any link.
            If SystemConfiguration.Current.AllowDuplicateIndividualLinking Then
                SetIndividualLinksStatus(Nothing)
            End If
            RaisePropertyChanged("SelectedFamilyMember",
            "SelectedFamilyMemberHasValue",
            "EnableToggleFamilyMembers"
            )
            ' Only selections made outside SetSelectedFamilyMember, and never a cleared selection,
            ' announce a new current applicant to other views.
            If m_IsInternalSetSelectedFamilyMember = False AndAlso m_SelectedFamilyMember IsNot Nothing Then
                EventAggregatorservice.EventService.GetEvent(Of UpdateCurrentApplicantEvent).Publish(m_SelectedFamilyMember.Individual)
            End If
        End Set
    End Property

    Public ReadOnly Property SelectedFamilyMemberHasValue As Boolean
        Get
            Return m_SelectedFamilyMember IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Used by FamilyBannerVM. Unused for "view" code of participant services.
    ''' </summary>
    Public ReadOnly Property FamilyMembers As List(Of FamilyMemberVM)
        Get
            Return m_ViewableFamilyMembers
        End Get
    End Property

    Public ReadOnly Property AllFamilyMembers As IList(Of FamilyMemberVM)
        Get
            Return m_AllFamilyMembers
        End Get
    End Property

    Public ReadOnly Property FamilyHasMembers As Boolean
        Get
            ' Counts only the viewable list, so a family whose members all lack header details
            ' reports no members.
            Return If(m_ViewableFamilyMembers Is Nothing, False, m_ViewableFamilyMembers.Count > 0)
        End Get
    End Property

    Public ReadOnly Property Address As String
        Get
            Return If(m_Family.PhysicalAddress Is Nothing, Nothing, m_Family.PhysicalAddress.StreetAddress1)
        End Get
    End Property

    Public ReadOnly Property City As String
        Get
            Dim _city As String = If(m_Family.PhysicalAddress Is Nothing, Nothing, m_Family.PhysicalAddress.City)
            'Add a comma to the end of the city name only if the data including and after the city
            'is going to exist.
            If Not String.IsNullOrWhiteSpace(_city) Then
                ' Example: city "Springfield" with state "IL" gives "Springfield, ", while the
                ' same city with no state and no zip stays "Springfield", leaving no dangling
                ' comma.
                If Not String.IsNullOrWhiteSpace(State) OrElse Not String.IsNullOrWhiteSpace(Zip) Then
                    _city &= ", "
                End If
            End If

            Return _city
        End Get
    End Property

    Public ReadOnly Property State As String
        Get
            ' Both the address and its State object may be missing; either case yields Nothing
            ' instead of an abbreviation.
            Return If(m_Family.PhysicalAddress Is Nothing, Nothing, If(m_Family.PhysicalAddress.State Is Nothing, Nothing, m_Family.PhysicalAddress.State.Abbreviation))
        End Get
    End Property

    Public ReadOnly Property Zip As String
        Get
            Return If(m_Family.PhysicalAddress Is Nothing, Nothing, m_Family.PhysicalAddress.ZipCode)
        End Get
    End Property

    Public ReadOnly Property FamilyLastName As String
        Get
            ' Example: a first parent/guardian with last name "Smith" gives "Smith Family".
            Return m_Family.ParentGuardian1.LastName & " Family"
        End Get
    End Property

    Public ReadOnly Property FamilyID As String
        Get
            Return m_Family.WicId
        End Get
    End Property

    Public ReadOnly Property EnableToggleFamilyMembers As Boolean
        Get
            If SelectedFamilyMember IsNot Nothing Then
                ' With a member selected, the toggle is enabled only when the family mixes
                ' statuses and that member is active ("A") or new ("N"); with no selection, only
                ' the mixed-status flag counts.
                Return m_FamilyHasInactiveAndActiveMembers = True AndAlso _
                    (SelectedFamilyMember.Status = "A" Or
                    SelectedFamilyMember.Status = "N")
            Else : Return m_FamilyHasInactiveAndActiveMembers
            End If
        End Get
    End Property


    Public Property FamilyHasInactiveAndActiveMembers As Boolean
        Get
            Return m_FamilyHasInactiveAndActiveMembers
        End Get
        Set(ByVal value As Boolean)
            m_FamilyHasInactiveAndActiveMembers = value
            RaisePropertyChanged("FamilyHasInactiveAndActiveMembers")
        End Set
    End Property

    Public Property ShowFamilyInactiveMembers As Boolean
        Get
            Return m_ShowFamilyInactiveMembers
        End Get
        Set(ByVal value As Boolean)
            m_ShowFamilyInactiveMembers = value
            ' The current list is emptied before being replaced, so a reference obtained earlier
            ' from FamilyMembers ends up empty rather than holding outdated members.
            m_ViewableFamilyMembers.Clear()

            If Not m_AllFamilyMembers Is Nothing AndAlso m_AllFamilyMembers.Count <> 0 Then
                ' In a family with no mix of statuses, the full list is shown whatever value was
                ' set, so the toggle cannot hide every member.
                If value = True Or (FamilyHasInactiveAndActiveMembers = False) Then
                    m_ViewableFamilyMembers = m_AllFamilyMembers.ToList
                Else 'Only show active and new menbers.
                    m_ViewableFamilyMembers = m_AllFamilyMembers.Where(Function(_Member As FamilyMemberVM) _Member.Status = "N" Or _Member.Status = "A").ToList

                End If
            End If

            ' FamilyMembers is named here because the viewable list was swapped for a new object,
            ' and bindings only see the change through this notice.
            RaisePropertyChanged("ShowFamilyInactiveMembers",
                                    "FamilyMembers",
                                    "EnableToggleFamilyMembers")
        End Set
    End Property

    Public Shared ReadOnly Property ClinicName As String
        Get
            Return m_ClinicName
        End Get
    End Property

    Public ReadOnly Property SelectedIndividualHasParent As Boolean
        Get
            Return SystemConfiguration.Current.AllowDuplicateIndividualLinking _
                    AndAlso m_SelectedIndividualHasParent
        End Get
    End Property

    Public ReadOnly Property SelectedIndividualHasDuplicates As Boolean
        Get
            Return SystemConfiguration.Current.AllowDuplicateIndividualLinking _
                    AndAlso m_SelectedIndividualHasDuplicates
        End Get
    End Property

    Public ReadOnly Property ShowSelectedFamilyPopup As Boolean
        Get
            Return m_ShowSelectedFamilyPopup
        End Get
    End Property

#End Region

#Region " Construction "

    ''' <summary>
    ''' Takes the family from the given individual, builds the clinic header, then wraps each family
    ''' individual that has matching header details.
    ''' </summary>
    Public Sub New(ByVal Individual As Individual, ByVal PreviousFamilyMembers As List(Of FamilyMemberVM))

        If Individual IsNot Nothing Then
            m_Family = Individual.Family
            GetFamilyHeader()

            Dim allFamilyIndividuals As List(Of IndividualHeaderDetails) = ParticipantServicesNavigationManager.Current.CurrentFamilyAllIndividualHeaderDetails

            m_AllFamilyMembers = New List(Of FamilyMemberVM)

            If allFamilyIndividuals IsNot Nothing AndAlso allFamilyIndividuals.Count > 0 Then
                For Each _individual In m_Family.AllIndividuals
                    ' SingleOrDefault throws if two header-detail entries share one IndividualID;
                    ' individuals without a matching entry are left out of the banner.
                    Dim FoundDetails As IndividualHeaderDetails = allFamilyIndividuals.Where(Function(x) x.IndividualID = _individual.ID).SingleOrDefault

                    If FoundDetails IsNot Nothing Then
                        m_AllFamilyMembers.Add(New FamilyMemberVM(_individual, FoundDetails))
                    End If
                Next

                ' Sorting must come first, because SetViewableFamilyMembers filters the sorted
                ' list and keeps its order.
                If m_AllFamilyMembers.Count <> 0 Then
                    SortFamilyMembers()
                    SetViewableFamilyMembers()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same member building as the individual-based constructor, starting from a family that may be
    ''' Nothing, in which case no members are built.
    ''' </summary>
    Public Sub New(ByVal family As Family, ByVal PreviousFamilyMembers As List(Of FamilyMemberVM))
        m_Family = family

        If m_Family IsNot Nothing Then
            GetFamilyHeader()

            Dim allFamilyIndividuals As List(Of IndividualHeaderDetails) = ParticipantServicesNavigationManager.Current.CurrentFamilyAllIndividualHeaderDetails

            m_AllFamilyMembers = New List(Of FamilyMemberVM)

            If allFamilyIndividuals IsNot Nothing AndAlso allFamilyIndividuals.Count > 0 Then
                For Each _individual In m_Family.AllIndividuals
                    Dim FoundDetails As IndividualHeaderDetails = allFamilyIndividuals.Where(Function(x) x.IndividualID = _individual.ID).SingleOrDefault

                    If FoundDetails IsNot Nothing Then
                        m_AllFamilyMembers.Add(New FamilyMemberVM(_individual, FoundDetails))
                    End If
                Next

                If m_AllFamilyMembers IsNot Nothing AndAlso m_AllFamilyMembers.Count <> 0 Then
                    SortFamilyMembers()
                    SetViewableFamilyMembers()
                End If
            End If
        End If
    End Sub
#End Region

#Region "Commands"

    Public ReadOnly Property LinkedIndividualsCommand As ICommand
        Get
            ' A new RelayCommand is created on each read of the property.
            Return New RelayCommand(AddressOf OnLinkedIndividuals)
        End Get
    End Property

    ''' <summary>
    ''' The action delegate to be run on clicking of the Duplicate Individual Resolution menu item
    ''' </summary>
    ''' <param name="param">No parameters needed here</param>
    Private Sub OnLinkedIndividuals(ByVal param As Object)
        ' A parent in a link relationship jumps to the family of its first linked individual;
        ' otherwise the duplicate-links view opens for the selected member.
        If SelectedIndividualHasParent Then
            Dim linkedFamily As Family = Family.GetFamilyByIndividualId(
                m_SelectedFamilyMember.LinkedIndividuals.First().IndividualID())
            If linkedFamily IsNot Nothing Then
                EventAggregatorservice.EventService.GetEvent(Of UpdateCurrentFamilyEvent)().Publish(linkedFamily)
                Dim targetView As String = "FamilyView"
                If ParticipantServicesNavigationManager.Current.LeftNavPanelMenuItems IsNot Nothing Then
                    Dim certItem As NavMenuItem =
                        ParticipantServicesNavigationManager.Current.LeftNavPanelMenuItems.Where(
                        Function(x) x.LinkText = "Certification").FirstOrDefault()
                    If certItem IsNot Nothing Then
                        ' The view falls back to "FamilyView" unless a "Certification" menu item
                        ' exists with at least one child, whose first child's view is then used.
                        If certItem.Children.Count > 0 Then targetView = certItem.Children(0).View
                    End If
                End If
                EventAggregatorservice.EventService.GetEvent(Of ParticipantServicesNavigateEvent)().Publish(targetView)
            End If
        Else
            ' Links flagged IsUnlinked are filtered out before being handed to the duplicate-links
            ' view model.
            Dim duplicateIndividualLinksVM As New IndividualDuplicateLinks(m_SelectedFamilyMember.LinkedIndividuals.FindAll(Function(x) x.IsUnlinked = False))
            EventAggregatorservice.EventService.GetEvent(Of ParticipantServicesNavigateEvent).Publish(
                New NavMgrNavigationPayload With {.View = "IndividualDuplicateLinks",
                                                  .ViewModel = duplicateIndividualLinksVM})

        End If
    End Sub

#End Region

#Region " Member Functions "

    ''' <summary>
    ''' Returns a resource key by category and gender. Any individual that is not a woman is cast to
    ''' Child, so a non-Child argument throws InvalidCastException. Example: a male infant gives
    ''' "MaleInfant", and a female child gives "FemaleChild".
    ''' </summary>
    Public Shared Function GetGenderResource(ByVal Individual As Individual) As String
        If Individual.IsWoman Then
            Return "FemaleAdult"
        End If

        Dim Child As Child = CType(Individual, Child)

        If Child.WicCategory = WicCategory.Infant Then
            If Child.Gender = Gender.Male Then
                Return "MaleInfant"
            End If

            Return "FemaleInfant"
        End If

        If Child.Gender = Gender.Male Then
            Return "MaleChild"
        End If

        Return "FemaleChild"
    End Function

    Public Sub SetSelectedFamilyMember(ByVal individual As Individual)
        If individual IsNot Nothing Then
            ' The viewable list is searched first; a member found only in the full list is
            ' probably inactive, so inactive members are switched on to make the selection
            ' visible.
            Dim MemberVM As FamilyMemberVM = m_ViewableFamilyMembers.Where(Function(m) m.Individual.Id = individual.Id).SingleOrDefault
            If MemberVM Is Nothing Then
                MemberVM = m_AllFamilyMembers.Where(Function(m) m.Individual.Id = individual.Id).SingleOrDefault
                ' This runs even when the full list has no match either, so the inactive members
                ' get shown without any selection change.
                ShowFamilyInactiveMembers = True
            End If

            ' Reselecting the same individual ID is skipped, which avoids repeat notifications and
            ' link recomputation.
            If MemberVM IsNot Nothing AndAlso (Me.m_SelectedFamilyMember Is Nothing OrElse MemberVM.Individual.Id <> Me.m_SelectedFamilyMember.Individual.Id) Then
                m_IsInternalSetSelectedFamilyMember = True
                Me.SelectedFamilyMember = MemberVM
                m_IsInternalSetSelectedFamilyMember = False
            End If
        End If
    End Sub

    Public Sub SortFamilyMembers()
        ' A later birth date sorts first, so the youngest comes first and the oldest last.
        ' Example: births in 1985 (woman), 2015 and 2023 sort as 2023, 2015, 1985; the woman is
        ' then moved to the front, giving 1985, 2023, 2015.
        m_AllFamilyMembers = m_AllFamilyMembers.OrderByDescending(Function(x) x.Individual.DateOfBirth).ToList
        Dim MomVM As FamilyMemberVM = m_AllFamilyMembers.LastOrDefault
        'Special sorting for mom
        If MomVM IsNot Nothing AndAlso MomVM.Individual.IsWoman Then
            m_AllFamilyMembers.Remove(MomVM)
            m_AllFamilyMembers.Insert(0, MomVM)
        End If
        'Special sorting for inactive members
        Dim sortedMembers As List(Of FamilyMemberVM) = m_AllFamilyMembers.ToList()
        ' Members whose status is neither "A" nor "N" are collected to go at the end.
        Dim inactiveMembers As List(Of FamilyMemberVM) = m_AllFamilyMembers.Where(Function(_Individual) _Individual.Status <> "A" And _Individual.Status <> "N").ToList()
        ' Active and new members keep their sorted order, including the woman moved to the front,
        ' ahead of the inactive ones.
        sortedMembers = m_AllFamilyMembers.Where(Function(_Individual) _Individual.Status = "A" Or _Individual.Status = "N").ToList
        sortedMembers.AddRange(inactiveMembers)
        m_AllFamilyMembers = sortedMembers
    End Sub

    Public Sub SetViewableFamilyMembers()
        ' Starts from only active or new members, in the order set by SortFamilyMembers.
        m_ViewableFamilyMembers = m_AllFamilyMembers.Where(Function(_Member) _Member.Status = "N" Or _Member.Status = "A").ToList

        'Set to include all family members if there is no members or if all of the family members are active.
        If m_ViewableFamilyMembers.Count = m_AllFamilyMembers.Count OrElse m_ViewableFamilyMembers.Count = 0 Then
            ' Example: with 3 members of which 2 are active, the counts differ, the flag becomes
            ' true and 2 are shown; with 0 or 3 active, everyone is shown and the flag is false.
            FamilyHasInactiveAndActiveMembers = False
            m_ViewableFamilyMembers = m_AllFamilyMembers.ToList
        Else : FamilyHasInactiveAndActiveMembers = True
        End If
    End Sub

    ''' <summary>
    ''' Resets both link flags and shows the popup by default, optionally removes one link (which
    ''' must be a DuplicateIndividualLink or the cast throws), then re-derives the flags from the
    ''' links that remain.
    ''' </summary>
    Friend Sub SetIndividualLinksStatus(ByVal LinkToBeRemoved As Object)
        m_SelectedIndividualHasParent = False
        m_SelectedIndividualHasDuplicates = False
        m_ShowSelectedFamilyPopup = True

        If m_SelectedFamilyMember IsNot Nothing AndAlso
           m_SelectedFamilyMember.LinkedIndividuals IsNot Nothing AndAlso
           m_SelectedFamilyMember.LinkedIndividuals.Count <> 0 Then
            If LinkToBeRemoved IsNot Nothing Then
                m_SelectedFamilyMember.LinkedIndividuals.Remove(CType(LinkToBeRemoved, DuplicateIndividualLink))
            End If
            If m_SelectedFamilyMember.LinkedIndividuals.Count <> 0 Then
                ' The member counts as the parent when the first link's DuplicateIndividualID
                ' equals the member's own ID; any other remaining link makes it a member with
                ' duplicates.
                If m_SelectedFamilyMember.LinkedIndividuals.Count >= 1 AndAlso
                   m_SelectedFamilyMember.LinkedIndividuals.First().DuplicateIndividualID =
                    m_SelectedFamilyMember.Individual().ID() Then
                    'This individual is the parent in the linking relationship
                    m_SelectedIndividualHasParent = True
                Else
                    m_SelectedIndividualHasDuplicates = True
                End If

                ' The popup stays hidden only while at least one link remains, so removing the
                ' last link shows it again.
                m_ShowSelectedFamilyPopup = False
            End If
        End If
        RaisePropertyChanged("SelectedIndividualHasParent",
                             "SelectedIndividualHasDuplicates",
                             "ShowSelectedFamilyPopup")

    End Sub

    Public Sub UpdateProperties()
        ' Raises the base class change notice without naming any property.
        RaisePropertyChanged()
    End Sub

    Private Sub GetFamilyHeader()
        ' Only the clinic name is loaded here; a missing clinic or a missing name leaves an empty
        ' string instead of Nothing.
        Dim clnc As Tormevo.Model.Clinic = Tormevo.Model.Clinic.GetClinic(m_Family.ClinicID)
        If clnc IsNot Nothing AndAlso clnc.ClinicName IsNot Nothing Then
            m_ClinicName = clnc.ClinicName
        Else : m_ClinicName = ""
        End If
    End Sub

#End Region

End Class
