' Corrects an individual's date of birth. Validate requires a real, non-future date and an
' existing individual. Execute sends the request with the UpdateCustomerDOB alert, and
' OnExecuteSuccess removes the Family for FamilyID from the cache.
Imports Tormevo
Imports Tormevo.Clinic.ViewModel.UpdateDataItems
Imports Tormevo.Framework


Public Class UpdateDateOfBirth
    Inherits UpdateDataItemBase

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Sub Validate()
        ' DateTime.MinValue, the default of an unset Date, is treated the same as having no date.
        If Not Date1Value.HasValue OrElse Date1Value.Value = DateTime.MinValue Then ValidationErrors.Add("Selected date is not valid. Select a valid date to continue.")
        ' Compared with the application's own TormevoDate, not the system clock. A Nothing date
        ' is reported by the check above.
        If Date1Value > Model.TormevoDate.Today Then ValidationErrors.Add("Date must not be in the future. Select a valid date to continue.")

        ' Each check adds its error without returning, so every problem is shown at once.
        Dim individual As Model.Individual = Model.Family.GetIndividual(Me.IndividualID)
        If individual Is Nothing Then ValidationErrors.Add("Participant cannot be found. Enter a valid Participant to continue.")


    End Sub

    Public Overrides Function Execute() As Boolean
        Dim request As Model.UpdateDataItemRequest = Me.GetUpdateDataItemRequest(Model.SystemAlert.UpdateCustomerDOB)
        Dim response = Model.DataServicesFactory.GetCertificationDataService().UpdateDataItem(request)
        ExecutionLogItems.AddRange(response.Messages)
        Return response.Success
    End Function

    Public Overrides Sub OnExecuteSuccess()
        Model.Cache.Remove(GetType(Model.Family), FamilyID)
    End Sub

End Class
