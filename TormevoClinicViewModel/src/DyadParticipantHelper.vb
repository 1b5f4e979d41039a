' Wraps one Individual with the date it was first used and an assignable food prescription,
' exposes that individual's identifiers and formatted name, and keeps a lazily created list of
' other helpers that RetrieveParticipantRelationship searches by participant ID.
Imports Tormevo.Model

''' <summary>
''' Helper class as a way to give each participant a food prescription and other needed data
''' </summary>
Public Class DyadParticipantHelper
    Private m_Participant As Individual
    Private m_FirstUseDate As DateTime
    Public Property FoodRx As FoodPrescription
    ''' <summary>
    ''' Stays Nothing until ParticipantRelationships is first read, which creates an empty list and
    ''' keeps it.
    ''' </summary>
    Private m_ParticipantRelationships As List(Of DyadParticipantHelper)

    Public Sub New(FirstUseDate As Date, Participant As Individual)
        m_Participant = Participant
        m_FirstUseDate = FirstUseDate
    End Sub

    Public ReadOnly Property Participant As Individual
        Get
            Return m_Participant
        End Get
    End Property

    Public ReadOnly Property FirstUseDate As Date
        Get
            Return m_FirstUseDate
        End Get
    End Property

    Public ReadOnly Property ID As Integer
        Get
            Return m_Participant.ID
        End Get
    End Property

    Public ReadOnly Property ParticipantID As String
        Get
            Return m_Participant.ParticipantID
        End Get
    End Property

    Public ReadOnly Property ParticipantName As String
        Get
            Return Individual.FormatName(m_Participant.FirstName, m_Participant.MiddleName, m_Participant.LastName)
        End Get
    End Property

    Public ReadOnly Property ParticipantRelationships As List(Of DyadParticipantHelper)
        Get
            If (m_ParticipantRelationships Is Nothing) Then _
                m_ParticipantRelationships = New List(Of DyadParticipantHelper)

            Return m_ParticipantRelationships
        End Get
    End Property

    Public Function RetrieveParticipantRelationship(ID As Integer) As DyadParticipantHelper
        ' Reading the property here creates the list if needed. An empty list or an unmatched ID
        ' returns Nothing, and when several entries share the ID, the earliest in list order is
        ' returned.
        If ParticipantRelationships IsNot Nothing AndAlso Not ParticipantRelationships.Count = 0 Then _
            Return (From e In ParticipantRelationships Where e.Participant.ID = ID).FirstOrDefault

        Return Nothing
    End Function
End Class
