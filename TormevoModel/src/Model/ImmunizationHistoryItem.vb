Namespace Tormevo.Model
    ''' <summary>
    ''' Immunization History Item record, as the view models read it.
    ''' </summary>
    Public Class ImmunizationHistoryItem
        Public Property Amount As Decimal
        Public Property StartDateAndTime As DateTime
        Public Property EndDateAndTime As DateTime
        Public Property CVXCode As String
        Public Property CPTCode As String
        Public Property Notes As String
        Public Property ProviderName As String
        Public Property ManufacturerName As String
        ''' <summary>The individual the immunization was given to.</summary>
        Public Property IndividualID As Integer

        ''' <summary>
        ''' The immunization registry's records of the individual, newest first; ErrorMessage is set
        ''' (and the list empty) when the registry holds none.
        ''' </summary>
        Public Shared Function GetImmunizationHistory(Individual As Individual, UserName As String, ClinicID As Integer, ByRef ErrorMessage As String) As List(Of ImmunizationHistoryItem)
            Dim records = If(DataServicesFactory.GetCertificationDataService().GetImmunizationHistory(Individual.ID, UserName, ClinicID), New List(Of ImmunizationHistoryItem))
            ErrorMessage = If(records.Count = 0, "The immunization registry holds no record of " & Individual.FullName & ".", String.Empty)
            Return records
        End Function

        ''' <summary>Records an immunization of the individual in the registry.</summary>
        Public Shared Sub AddToImmunizationRegistry(Item As ImmunizationHistoryItem)
            DataServicesFactory.GetCertificationDataService().AddImmunizationHistoryItem(Item)
        End Sub
    End Class
End Namespace
