' A popup view model for starting a case file, in one of two modes: choosing a staff member from a
' name search, or choosing a family by its ID. WICStaffSelected and WICIDSelected act as an
' exclusive pair that picks the mode, and each setter recomputes CreateEnabled for its mode. The
' Lookup command raises IsPageLoading and hands OnThreadedLookup to StartAsynchronousTasks. That
' routine either validates the ID and loads SelectedFamily, or fills StaffLookupResults from the
' three name fields. Create and Cancel both close the popup, and only Create raises
' CreateButtonPressed.
Imports Tormevo.Framework
Imports Tormevo.Model
Imports System.Windows.Input

Public Class CreateCaseFilePopup
    Inherits ViewModelBase

    Private m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True, so the popup opens in staff mode.
    ''' </summary>
    Private m_WICStaffSelected As Boolean = True
    Public Property WICStaffSelected As Boolean
        Get
            Return m_WICStaffSelected
        End Get
        Set(value As Boolean)
            ' Errors are cleared on every assignment, including False. Setting False leaves
            ' WICIDSelected as it was, so neither mode may be selected.
            ClearAllValidationErrors()
            m_WICStaffSelected = value
            If value Then
                ' Writes the other flag's backing field directly so that flag's setter logic does
                ' not run. The combined RaisePropertyChanged below then refreshes both flags and
                ' SelectedFamily.
                m_WICIDSelected = False
                If SelectedStaff IsNot Nothing Then
                    CreateEnabled = True
                Else
                    CreateEnabled = False
                End If
            End If
            RaisePropertyChanged("WICStaffSelected", "WICIDSelected", "SelectedFamily")
        End Set
    End Property

    Private m_WICIDSelected As Boolean
    Public Property WICIDSelected As Boolean
        Get
            Return m_WICIDSelected
        End Get
        Set(value As Boolean)
            m_WICIDSelected = value
            ' Unlike WICStaffSelected, this setter does not clear validation errors. Create is
            ' enabled only if an earlier lookup already found a family.
            If value Then
                m_WICStaffSelected = False
                If SelectedFamily IsNot Nothing Then
                    CreateEnabled = True
                Else
                    CreateEnabled = False
                End If
            End If
            RaisePropertyChanged("WICStaffSelected", "WICIDSelected", "SelectedFamily")
        End Set
    End Property

    Private m_FamilyLookupResults As List(Of Family)
    Public Property FamilyLookupResults As List(Of Family)
        Get
            Return m_FamilyLookupResults
        End Get
        Set(value As List(Of Family))
            m_FamilyLookupResults = value
            RaisePropertyChanged("FamilyLookupResults")
        End Set
    End Property

    Private m_StaffLookupResults As ThreadSafeObservableCollection(Of AppUser)
    Public Property StaffLookupResults As ThreadSafeObservableCollection(Of AppUser)
        Get
            Return m_StaffLookupResults
        End Get
        Set(value As ThreadSafeObservableCollection(Of AppUser))
            m_StaffLookupResults = value
            RaisePropertyChanged("StaffLookupResults")
        End Set
    End Property

    Private m_SelectedStaff As AppUser
    Public Property SelectedStaff As AppUser
        Get
            Return m_SelectedStaff
        End Get
        Set(value As AppUser)
            m_SelectedStaff = value
            ' Create is enabled by any non-null staff choice, whichever mode is active.
            If value IsNot Nothing Then
                CreateEnabled = True
            Else
                CreateEnabled = False
            End If
            RaisePropertyChanged("SelectedStaff")
        End Set
    End Property

    Private m_SelectedFamily As Family
    Public Property SelectedFamily As Family
        Get
            Return m_SelectedFamily
        End Get
        Set(value As Family)
            ' Leaves CreateEnabled unchanged; in family mode OnThreadedLookup sets it after
            ' calling GetFamily.
            m_SelectedFamily = value
            RaisePropertyChanged("SelectedFamily")
        End Set
    End Property

    ''' <summary>
    ''' Written by both mode setters, SelectedStaff and OnThreadedLookup, so its value reflects
    ''' whichever of these ran last.
    ''' </summary>
    Private m_CreateEnabled As Boolean = False
    Public Property CreateEnabled As Boolean
        Get
            Return m_CreateEnabled
        End Get
        Set(value As Boolean)
            m_CreateEnabled = value
            RaisePropertyChanged("CreateEnabled")
        End Set
    End Property

    Private m_LookupEnabled As Boolean = True
    Public Property LookupEnabled As Boolean
        Get
            Return m_LookupEnabled
        End Get
        Set(value As Boolean)
            m_LookupEnabled = value
            RaisePropertyChanged("LookupEnabled")
        End Set
    End Property

    Private m_WICID As String = String.Empty
    Public Property WICID As String
        Get
            Return m_WICID
        End Get
        Set(value As String)
            m_WICID = value
            RaisePropertyChanged("WICID")
        End Set
    End Property

    Private m_UserName As String = String.Empty
    Public Property UserName As String
        Get
            Return m_UserName
        End Get
        Set(value As String)
            m_UserName = value
            RaisePropertyChanged("UserName")
        End Set
    End Property

    Private m_FirstName As String = String.Empty
    Public Property FirstName As String
        Get
            Return m_FirstName
        End Get
        Set(value As String)
            m_FirstName = value
            RaisePropertyChanged("FirstName")
        End Set
    End Property

    Private m_LastName As String = String.Empty
    Public Property LastName As String
        Get
            Return m_LastName
        End Get
        Set(value As String)
            m_LastName = value
            RaisePropertyChanged("LastName")
        End Set
    End Property

    Private m_StaffMessage As String
    Public Property StaffMessage As String
        Get
            Return m_StaffMessage
        End Get
        Set(value As String)
            m_StaffMessage = value
            RaisePropertyChanged("StaffMessage")
        End Set
    End Property

    Private m_StaffMessageVisible As Boolean = False
    Public Property StaffMessageVisible As Boolean
        Get
            Return m_StaffMessageVisible
        End Get
        Set(value As Boolean)
            m_StaffMessageVisible = value
            RaisePropertyChanged("StaffMessageVisible")
        End Set
    End Property

    Private m_FamilyMessage As String
    Public Property FamilyMessage As String
        Get
            Return m_FamilyMessage
        End Get
        Set(value As String)
            m_FamilyMessage = value
            RaisePropertyChanged("FamilyMessage")
        End Set
    End Property

    Private m_FamilyMessageVisible As Boolean = False
    Public Property FamilyMessageVisible As Boolean
        Get
            Return m_FamilyMessageVisible
        End Get
        Set(value As Boolean)
            m_FamilyMessageVisible = value
            RaisePropertyChanged("FamilyMessageVisible")
        End Set
    End Property

    ''' <summary>
    ''' The event carries only the staff member. The family chosen in ID mode is not an argument and
    ''' stays reachable through SelectedFamily.
    ''' </summary>
    Public Event CreateButtonPressed(_SelectedStaff As AppUser)

    Public ReadOnly Property Lookup As ICommand
        Get
            ' Each read of a command property builds a new RelayCommand around the handler.
            Return New RelayCommand(AddressOf OnLookup)
        End Get
    End Property

    Public ReadOnly Property Create As ICommand
        Get
            Return New RelayCommand(AddressOf OnCreate)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnLookup(NavigateTo As Object)
        ' The loading flag is set here, before the work is queued, and is cleared only on the last
        ' line of OnThreadedLookup.
        IsPageLoading = True
        StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)(New Action(Of Object)(AddressOf OnThreadedLookup), Nothing))
    End Sub

    Private Sub OnThreadedLookup(obj As Object)
        ' The mode comes from the backing field. In staff mode the family fields are not touched.
        If m_WICIDSelected Then
            FamilyMessageVisible = False
            ' Errors are cleared before Validate, so its error count reflects only the ID check
            ' made there.
            ClearAllValidationErrors()
            If Validate() Then
                If Len(Trim(WICID)) > 0 Then
                    ' With a WICID of "123", GetFamily("123") is stored. A non-null result enables
                    ' Create, and Nothing takes the error branch below.
                    SelectedFamily = Family.GetFamily(WICID)
                    If SelectedFamily IsNot Nothing Then
                        CreateEnabled = True
                        FamilyMessageVisible = False
                    Else
                        CreateEnabled = False
                        ' The entered ID is put into the message template, and the summary is
                        ' shown so the error appears to the user.
                        AddValidationError("Family Search", String.Format(StringTable.CaseFile.InformationalMessages.InvalidWICID, WICID), MessageType.Erratum)
                        IsValidationErrorSummaryVisible = True
                    End If
                Else
                    FamilyMessage = "Family ID is required"
                    FamilyMessageVisible = False
                    CreateEnabled = False
                    SelectedFamily = Nothing
                End If
            Else
                IsValidationErrorSummaryVisible = True
            End If
        Else
            ' Nothing in any search field becomes an empty string, so LookupWICStaff always
            ' receives three non-null strings.
            If UserName Is Nothing Then UserName = ""
            If FirstName Is Nothing Then FirstName = ""
            If LastName Is Nothing Then LastName = ""
            ' The results are wrapped in a new collection and assigned through the property, so
            ' the bound list is replaced and the change is raised.
            StaffLookupResults = New ThreadSafeObservableCollection(Of AppUser)(Family.LookupWICStaff(UserName, FirstName, LastName))
            ' An empty result disables Create. A non-empty result leaves CreateEnabled as it was
            ' until the SelectedStaff setter runs.
            If StaffLookupResults.Count = 0 Then
                StaffMessage = "No matching staff found"
                StaffMessageVisible = True
                CreateEnabled = False
            Else
                StaffMessageVisible = False
            End If
        End If
        IsPageLoading = False
    End Sub

    Private Sub OnCreate(NavigateTo As Object)
        ' The popup is closed before listeners run, and the current SelectedStaff is sent even
        ' when nothing is selected.
        ShowPopup = False
        RaiseEvent CreateButtonPressed(SelectedStaff)
    End Sub

    Private Sub OnCancel(NavigateTo As Object)
        ShowPopup = False
    End Sub

    ''' <summary>
    ''' Checks all applicable fields to ensure that they are valid. Adds the applicable validation error message(s) if any of the fields are invalid.
    ''' </summary>
    ''' <returns>True if all fields are valid, False if one or more field is invalid.</returns>
    Private Function Validate() As Boolean
        ' Trim and Len treat Nothing as empty. A WICID of Nothing or "   " therefore gives length
        ' 0 and adds the FamilyID error.
        If Len(Trim(WICID)) = 0 Then
            AddValidationError("Family Search", StringTable.EducationalBuy.ValidationErrorMessages.FamilyID, MessageType.Erratum)
        End If
        ' Any validation error counts here, not only the one added above, so errors left over from
        ' earlier code also make this return False.
        If ValidationErrors.Count = 0 Then 'Success
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub New()
        ' Sets the help link the base class offers for this popup.
        HelpLink = Help.Maintain_Case_Files
    End Sub

End Class
