Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Violation record, as the view models read it.
    ''' </summary>
    Public Class VendorViolation
        Inherits ModelBase

        Public Property ViolationID As Integer
        Public Property AssessmentSummary As String
        Public Property OverrideReason As String
        Public Property Violation As Violation
        Public Property StaffEventID As Integer
        Public Property VendorID As Integer
        Public Property IsAssessed As Boolean
        Public Property OverrideByUserId As Integer
        Public Property [Date] As Date
        Public Property InvestigationID As Integer?

        ''' <summary>The vendor violation of that ID; Nothing when there is none.</summary>
        Public Shared Function GetVendorViolation(ID As Integer) As VendorViolation
            Return DataServicesFactory.GetVendorDataservice().GetVendorViolation(ID)
        End Function

        ''' <summary>The monitoring visit that found the violation; Nothing when none did.</summary>
        Public Property MonitoringVisitID As Integer?

        ''' <summary>The assessed vendor violations that monitoring visit found.</summary>
        Public Shared Function GetAssessedVendorViolationsForMonitorVisit(MonitoringVisitID As Integer) As List(Of VendorViolation)
            Return DataServicesFactory.GetVendorDataservice().GetAssessedVendorViolationsForMonitorVisit(MonitoringVisitID)
        End Function

        ''' <summary>Deletes the vendor violation of that ID found by that monitoring visit.</summary>
        Public Shared Sub DeleteVendorViolationForMonitorVisit(MonitoringVisitID As Integer, VendorViolationID As Integer)
            DataServicesFactory.GetVendorDataservice().DeleteVendorViolationForMonitorVisit(MonitoringVisitID, VendorViolationID)
        End Sub

        ''' <summary>
        ''' The vendor's current sanction points: for each assessed violation still within its
        ''' violation's review period (months), the points of the penalty for that occurrence.
        ''' </summary>
        Public Shared Function GetTotalCurrentSantionPoints(VendorID As Integer) As Integer
            Return DataServicesFactory.GetVendorDataservice().GetTotalCurrentSanctionPoints(VendorID)
        End Function
    End Class
End Namespace
