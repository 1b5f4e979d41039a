Namespace Tormevo.Model
    ''' <summary>
    ''' Medical Documentation record, as the view models read it.
    ''' </summary>
    Public Class MedicalDocumentation
        Inherits ModelBase

        ''' <summary>
        ''' Typed as the base ScannedDocument, so it can also hold
        ''' MedicalDocumentationScannedDocument items, which inherit from it.
        ''' </summary>
        Public Property ScannedDocuments As List(Of ScannedDocument)
        Public Property EffectiveDate As Date
        Public Property ExpirationDate As Date
        Public Property MedicalReason As MedicalReason
        Public Property ActivityId As Integer
        Public Property ActivityDescription As String
        Public Property IndividualName As String
        Public Property WICStaffNameModified As String
        ''' <summary>
        ''' Each detail names one prescribed food subcategory.
        ''' </summary>
        Public Property MedicalDocumentationDetails As List(Of MedicalDocumentationDetail)
        ''' <summary>
        ''' Looks the record up by activity ID, not by its own ID, through the certification data
        ''' service.
        ''' </summary>
        Public Shared Function GetMedicalDocumentation(ActivityId As Integer) As MedicalDocumentation
            Return DataServicesFactory.GetCertificationDataService().GetMedicalDocumentation(ActivityId)
        End Function
    End Class
End Namespace
