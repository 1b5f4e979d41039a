' Changes the estimated delivery date for a certified pregnant woman. Validate requires exactly
' one active Pregnant certification covering the current moment and stores its ID in
' CertificationID. It also checks that the new date falls within 40 weeks from today. Execute
' sends the request with the ChangeEstimatedDeliveryDate alert.
Imports Tormevo
Imports Tormevo.Clinic.ViewModel.UpdateDataItems
Imports Tormevo.Framework
Imports Tormevo.Model
Imports <xmlns:ns="Tormevo.Clinic.xsd">

Public Class UpdateDataItemEstimatedDeliveryDate
    Inherits UpdateDataItemBase

    Public Sub New()
        MyBase.New()
    End Sub


    Public Overrides Sub Validate()
        Dim Certifications = Model.Certification.GetCertificationsByIndividual(Me.IndividualID, Model.WicCategory.Pregnant, Nothing)
        ' Both bounds are compared strictly, so a certification that starts or ends exactly now
        ' does not count.
        Dim now As Date = DateTime.Now

        Select Case (From x In Certifications
            Where x.StartDate < now And x.EndDate > now And x.IsActive Select x).Count
            Case 0
                Me.ValidationErrors.Add("Participant is not a currently certified Pregnant woman.")

            Case 1
                Dim certification As Model.Certification = (From x In Certifications
                    Where x.StartDate < now And x.EndDate > now _
                    And x.IsActive).FirstOrDefault()
                Me.CertificationID = certification.ID

            Case Else
                Me.ValidationErrors.Add("Multiple Certifications found for this Participant.")

        End Select


        ' Accepts today through today plus 280 days. An empty Date1Value makes the comparison
        ' Nothing, which If treats as False, so it lands in the error branch.
        If Me.Date1Value >= DateTime.Today AndAlso Me.Date1Value < DateTime.Today.AddDays(281) Then '40 weeks
        Else
            Me.ValidationErrors.Add("Selected Date is not within valid range of today's date through 40 weeks into the future.")
        End If

    End Sub

    Public Overrides Function Execute() As Boolean
        Dim request As UpdateDataItemRequest = Me.GetUpdateDataItemRequest(Model.SystemAlert.ChangeEstimatedDeliveryDate)
        Dim response = Model.DataServicesFactory.GetCertificationDataService().UpdateDataItem(request)
        ExecutionLogItems.AddRange(response.Messages)
        Return response.Success
    End Function


End Class
