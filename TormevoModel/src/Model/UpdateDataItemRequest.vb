Namespace Tormevo.Model
    ''' <summary>
    ''' Update Data Item Request record, as the view models read it.
    ''' </summary>
    Public Class UpdateDataItemRequest
        Public Property IndividualID As Integer
        Public Property FamilyID As Integer
        Public Property PregnancyID As Integer
        Public Property ApplicationID As Integer
        Public Property ParticipationID As Integer
        Public Property CertificationID As Integer
        Public Property SystemAlertID As Integer
        Public Property Date1Value As Date
        Public Property String1Value As String
        Public Property ParticipantName As String
    End Class
End Namespace
