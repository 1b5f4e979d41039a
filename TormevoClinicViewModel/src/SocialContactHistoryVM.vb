''' <summary>
''' The social contacts of an application, as shown in the family eco-social summary.
''' </summary>
Public Class SocialContactHistoryVM
    Inherits ViewModelBase

    Private ReadOnly m_Application As Model.Application
    Private ReadOnly m_ScanningDialogsVM As ScanningDialogsControlVM
    Private m_SocialContacts As List(Of Model.SocialContact)

    ''' <summary>The history of the current application's individual (ParticipantServicesNavigationManager.CurrentApplication), as the page opened by name.</summary>
    Public Sub New()
        Me.New(ParticipantServicesNavigationManager.Current.CurrentApplication, Nothing)
    End Sub

    ''' <summary>The history of the application's individual; ScanningDialogsVM (may be Nothing) shows their scans.</summary>
    Public Sub New(ByVal Application As Model.Application, ByVal ScanningDialogsVM As ScanningDialogsControlVM)
        m_Application = Application
        m_ScanningDialogsVM = ScanningDialogsVM
    End Sub

    ''' <summary>The social contacts recorded with the individual's applications, latest application first (read on first use).</summary>
    Public ReadOnly Property SocialContacts As List(Of Model.SocialContact)
        Get
            If m_SocialContacts Is Nothing Then
                Dim individual As Model.Individual = m_Application.Individual
                m_SocialContacts = If(individual Is Nothing, New List(Of Model.Application), individual.GetApplications()) _
                    .Where(Function(_A) _A.SocialContact IsNot Nothing) _
                    .OrderByDescending(Function(_A) _A.ApplicationDate) _
                    .Select(Function(_A) _A.SocialContact).ToList()
            End If
            Return m_SocialContacts
        End Get
    End Property

End Class
