Imports Tormevo.Model

Partial Public Class GrowthChartVM

    ''' <summary>The child's anthropometric contacts, oldest first, that the child charts and grid show.</summary>
    Public Property Contacts As New List(Of ChildAnthropometricContactHistoryItem)

    ''' <summary>The woman's anthropometric contacts of m_Pregnancy that the pregnancy chart and grid show.</summary>
    Public Property WomanContacts As New List(Of WomanAnthropometricContactHistoryItem)

    ''' <summary>
    ''' The growth chart of the participant open in Participant Services: a child's contacts with the
    ''' charts for his age, or the contacts of a woman's latest pregnancy with the weight gain chart.
    ''' </summary>
    Public Sub New()
        Dim individual As Individual = ParticipantServicesNavigationManager.Current.CurrentIndividual
        ClearChart()
        If TypeOf individual Is Model.Child Then
            Child = DirectCast(individual, Model.Child)
            Contacts = Child.GetAnthropometricContactHistory()
            SetVisibility(If(Contacts.Count > 0, VisibilitySetting.ChildContacts, VisibilitySetting.ChildNoContacts))
            SetAvalibleChildChartListOld()
        ElseIf TypeOf individual Is Model.Woman Then
            Dim woman = DirectCast(individual, Model.Woman)
            m_Pregnancy = woman.GetPregnancyHistory().Where(Function(p) p.LatestEDD.HasValue AndAlso Not String.IsNullOrEmpty(p.LMP)).OrderByDescending(Function(p) p.LatestEDD).FirstOrDefault()
            If m_Pregnancy IsNot Nothing Then
                If m_Pregnancy.Woman Is Nothing Then m_Pregnancy.Woman = woman
                WomanContacts = m_Pregnancy.GetAnthropometricContactHistory()
                SetAvailableWomanChartList()
            End If
            SetVisibility(If(SelectedChart IsNot Nothing, VisibilitySetting.WomanContacts, VisibilitySetting.WomanNoContacts))
        End If
    End Sub

    Private Shared Function KilogramsToPounds(Kilograms As Double) As Double
        Return Kilograms * 2.20462262185
    End Function

    Private Shared Function CentimetersToInches(Centimeters As Double) As Double
        Return Centimeters / 2.54
    End Function

End Class
