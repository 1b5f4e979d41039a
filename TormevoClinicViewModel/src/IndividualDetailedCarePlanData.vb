''' <summary>
''' What a member's part of the detailed care plan reads from the store: the woman's height and
''' weight history.
''' </summary>
Public Class IndividualDetailedCarePlanData

    Private ReadOnly m_Individual As Model.Individual
    Private m_WomanAnthropometricContactHistoryItems As List(Of Model.WomanAnthropometricContactHistoryItem)

    Public Sub New(ByVal Individual As Model.Individual)
        m_Individual = Individual
    End Sub

    ''' <summary>The woman's height and weight contacts, latest first; empty for a child.</summary>
    Public ReadOnly Property WomanAnthropometricContactHistoryItems As List(Of Model.WomanAnthropometricContactHistoryItem)
        Get
            If m_WomanAnthropometricContactHistoryItems Is Nothing Then
                Dim woman As Model.Woman = TryCast(m_Individual, Model.Woman)
                m_WomanAnthropometricContactHistoryItems = If(woman Is Nothing, New List(Of Model.WomanAnthropometricContactHistoryItem), woman.GetAnthropometricContactHistoryForWoman())
            End If
            Return m_WomanAnthropometricContactHistoryItems
        End Get
    End Property

End Class
