' Deletes one participation record for an individual, chosen by participation month.
' GetComboBox1Items offers the months from one month back to three months ahead. Validate checks
' that exactly one live participation matches the chosen month and stores its ID in
' ParticipationID. Execute then sends that ID with the DeleteParticipation alert to the
' certification data service.
Imports Tormevo
Imports Tormevo.Clinic.ViewModel.UpdateDataItems
Imports Tormevo.Clinic.ViewModel.UpdateDataItems.BindingClasses
Imports Tormevo.Framework


Public Class DeleteParticipation
    Inherits UpdateDataItemBase

    Public Sub New()
        MyBase.New()
    End Sub


    Private mMonths As List(Of Model.ParticipationMonth)

    Public Overrides Function GetComboBox1Items() As System.Collections.Generic.List(Of BindingClasses.GeneralListItem)
        ' The window spans five calendar months: if today is in May, earlier falls in April and
        ' later falls in August.
        Dim earlier = Date.Today.AddMonths(-1)
        Dim later = Date.Today.AddMonths(3)

        mMonths = Model.DataServicesFactory.GetFoodDataService().GetParticipationMonthsInRange(earlier.Month, earlier.Year, later.Month, later.Year).ToList()
        Dim ComboBox1Items As List(Of GeneralListItem) = New List(Of GeneralListItem)
        For Each Month As Model.ParticipationMonth In mMonths
            ComboBox1Items.Add(New GeneralListItem With {.ID = Month.ID.ToString(), .Description = Month.Description})
        Next

        Return ComboBox1Items
    End Function

    Public Overrides Sub Validate()
        Dim participations = Model.DataServicesFactory.GetFoodDataService().GetParticipationsByIndividualID(IndividualID)
        ' This value is read as a participation month ID, the same kind of ID that
        ' GetComboBox1Items puts in each item.
        Dim requestedMonth = CInt(String1Value)

        ' Deleted and disregarded participations are filtered out, so only live records are
        ' counted.
        Dim vp = From p In participations
                 Where p.ParticipationMonthID = requestedMonth AndAlso p.IsDeleted = False AndAlso p.IsDisregarded = False

        ' Only a single match sets ParticipationID. Zero or several matches leave it unset and add
        ' an error instead.
        Select Case vp.Count
            Case 0 : ValidationErrors.Add("There is no participation for this month to be deleted.")
            Case 1
                Dim participation = vp.Single
                ParticipationID = participation.ID
            Case Else : ValidationErrors.Add("Individual has multiple participations that match the date specified. These cannot be deleted using this screen.")
        End Select

    End Sub

    Public Overrides Function Execute() As Boolean
        Dim request As Model.UpdateDataItemRequest = Me.GetUpdateDataItemRequest(Model.SystemAlert.DeleteParticipation)
        Dim response = Model.DataServicesFactory.GetCertificationDataService().UpdateDataItem(request)
        ExecutionLogItems.AddRange(response.Messages)
        Return response.Success
    End Function

End Class
