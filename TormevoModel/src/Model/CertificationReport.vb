Namespace Tormevo.Model

    ''' <summary>
    ''' Certifications a clinic made in one month, counted apart for families that reported no
    ''' income; the agency analysis charts the no-income share from these rows.
    ''' </summary>
    Public Class CertificationReport
        Inherits ModelBase

        Public Property ClinicID As Integer
        Public Property Month As Integer
        Public Property Year As Integer
        Public Property HasNoIncome As Boolean
        Public Property TotalCertifications As Integer?

        ''' <summary>The rows of those clinics for that month.</summary>
        Public Shared Function GetCertificationReportsByClinicIDList(Month As Integer, Year As Integer, ClinicIDs As List(Of Integer)) As List(Of CertificationReport)
            Return DataServicesFactory.GetCertificationDataService().GetCertificationReportsByClinicIDList(Month, Year, ClinicIDs)
        End Function

    End Class

End Namespace
