''' <summary>
''' The profile of a user account; when the user belongs to a family (a participant's own
''' account), with that family.
''' </summary>
Public Class UserProfile
    Inherits ViewModelBase

    Private m_AppUser As AppUser_VM
    Private m_Family As Model.Family

    Public Sub New(ByVal AppUserID As Integer)
        m_AppUser = New AppUser_VM(AppUserID)
    End Sub

    Public Sub New(ByVal AppUserID As Integer, ByVal FamilyID As Integer)
        Me.New(AppUserID)
        m_Family = Model.Family.GetFamily(FamilyID)
    End Sub

    ''' <summary>The user shown.</summary>
    Public ReadOnly Property AppUser As AppUser_VM
        Get
            Return m_AppUser
        End Get
    End Property

    ''' <summary>The family the user belongs to; Nothing when the user is in none.</summary>
    Public ReadOnly Property Family As Model.Family
        Get
            Return m_Family
        End Get
    End Property

End Class
