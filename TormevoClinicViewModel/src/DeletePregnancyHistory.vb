Imports Tormevo
Imports Tormevo.Clinic.ViewModel.UpdateDataItems
Imports Tormevo.Framework

''' <summary>
''' Deletes a pregnancy chosen by delivery date, and refuses when that pregnancy is tied to any
''' earlier certification or application of the individual.
''' </summary>
Public Class DeletePregnancyHistory
    Inherits UpdateDataItemBase

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Sub Validate()

        ' An empty Date1Value matches no pregnancy, so it is reported through the zero-match
        ' error.
        Dim pregnancies As List(Of Model.Pregnancy) = Model.Woman.GetAllPregnancies(Me.IndividualID)
        ' Matches on delivery date alone; the Select below refuses zero or several matches.
        Dim matchingPregnancies = (From _Item In pregnancies
                        Where _Item.DeliveryDate = Me.Date1Value).ToList()

        Select Case matchingPregnancies.Count
            Case 0 : ValidationErrors.Add("Individual has no pregnancies that match that date.")
            Case 1
                Dim pregnancy As Model.Pregnancy = matchingPregnancies.Single
                ' Set before the checks so Execute targets this pregnancy; both checks run, so
                ' both errors can appear together.
                Me.PregnancyID = pregnancy.ID
                Dim individual As Model.Individual = Model.Family.GetIndividual(IndividualID)
                Dim certifications = individual.GetAllPreviousCertificationsForIndividual()
                ' Only certifications whose PregnancyID equals the one just set count; other
                ' certifications of the individual do not block the delete.
                If (certifications.Where(Function(x) x.PregnancyID = Me.PregnancyID).Any()) Then
                    Me.ValidationErrors.Add("This pregnancy is tied to a certification and cannot be deleted using this screen.")
                End If

                Dim applications = individual.GetApplications()
                If (applications.Where(Function(x) x.PregnancyID = Me.PregnancyID).Any()) Then
                    Me.ValidationErrors.Add("This pregnancy is tied to an application and cannot be deleted using this screen.")
                End If

            Case Else : ValidationErrors.Add("Individual has multiple pregnancies that match that date. These cannot be deleted using this screen.")
        End Select

    End Sub

    Public Overrides Function Execute() As Boolean
        ' The request carries the PregnancyID set in Validate; if Validate found no single match,
        ' that ID stays 0.
        Dim request As Model.UpdateDataItemRequest = Me.GetUpdateDataItemRequest(Model.SystemAlert.UpdatePregnancyHistory)
        Dim response = Model.DataServicesFactory.GetCertificationDataService().UpdateDataItem(request)
        ' The service messages are added to the log whether the update succeeds or fails, and the
        ' result is returned as given.
        ExecutionLogItems.AddRange(response.Messages)
        Return response.Success
    End Function


End Class
