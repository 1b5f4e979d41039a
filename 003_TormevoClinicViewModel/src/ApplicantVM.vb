''' <summary>
''' Screen that adds a new family (applicant) from the dashboard or the master calendar.
''' FamilySaveSuccessful hands over the saved family; ShowClinicMasterCalendar asks to open the
''' calendar for it.
''' </summary>
Public Class ApplicantVM
    Inherits ViewModelBase

    Public Event FamilySaveSuccessful(ByVal sender As Object, ByVal e As SelectFamiltyEventArgs)
    Public Event ShowClinicMasterCalendar(ByVal Value As Object)
    Public Event HidePopup()

    Private ReadOnly m_Family As Model.Family
    Private ReadOnly m_Parent As ViewModelBase
    Private ReadOnly m_ApplicantControlVM As ApplicantControl

    ''' <summary>A new family, from the screen (dashboard or calendar) that shows it as a popup.</summary>
    Public Sub New(Parent As ViewModelBase)
        m_Parent = Parent
        m_ApplicantControlVM = New ApplicantControl()
    End Sub

    ''' <summary>An existing (e.g. online) family, opened as a page of its own when Parent is Nothing.</summary>
    Public Sub New(Family As Model.Family, Parent As ViewModelBase)
        m_Family = Family
        m_Parent = Parent
        m_ApplicantControlVM = New ApplicantControl(Family, New ObservableCollection(Of ApplicantListMemberVM)(Family.AllIndividuals.Select(Function(_I) New ApplicantListMemberVM(_I))), Family.PhysicalAddress)
    End Sub

    ''' <summary>The family's participants, and the search for duplicates of them.</summary>
    Public ReadOnly Property ApplicantControlVM As ApplicantControl
        Get
            Return m_ApplicantControlVM
        End Get
    End Property
End Class
