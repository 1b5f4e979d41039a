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
    End Class
End Namespace
