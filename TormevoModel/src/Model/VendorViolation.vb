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

        ''' <summary>
        ''' The vendors registered for the training event whose violations call for mandatory
        ''' training that no training event has completed yet, one row per such violation.
        ''' </summary>
        Public Shared Function GetVendorsWithOutstandingMandatoryTrainingByTrainingEvent(StaffEventID As Integer) As List(Of MandatoryTrainingVendor)
            Return DataServicesFactory.GetVendorDataservice().GetVendorsWithOutstandingMandatoryTrainingByTrainingEvent(StaffEventID)
        End Function

        Public Shared Function GetVendorViolation(ID As Integer) As VendorViolation
            Return DataServicesFactory.GetVendorDataservice().GetVendorViolation(ID)
        End Function

        ''' <summary>Saves the vendor violation (e.g. the training event that completed its mandatory training).</summary>
        Public Sub Save()
            ID = DataServicesFactory.GetVendorDataservice().SaveVendorViolation(Me)
        End Sub

        ''' <summary>The investigation action (monitoring visit, inventory audit or compliance buy) that found the violation.</summary>
        Public Property InvestigationActionID As Integer?



        ''' <summary>Where the screens go once an investigation's violations are assessed.</summary>
        Public Enum NavigateAfterVendorViolationAssessment
            ''' <summary>No violation disqualifies the vendor: the investigation summary.</summary>
            None = 0
            ''' <summary>A violation found by compliance buys disqualifies the vendor.</summary>
            DisqualificationIllegalCompliance = 1
            ''' <summary>A violation of an EBT retailer buy disqualifies the vendor.</summary>
            DisqualificationEBTRetailerBuy = 2
        End Enum

        ''' <summary>
        ''' Where to go after the violations are assessed: a disqualification when an assessed violation
        ''' has a penalty that disqualifies (a disqualification period, required or given, or a permanent
        ''' disqualification); of an EBT retailer buy when that violation's category names EBT, else of
        ''' illegal compliance. None otherwise.
        ''' </summary>
        Public Shared Function GetNavigationAfterVendorViolationAssessment(Violations As List(Of VendorViolation)) As NavigateAfterVendorViolationAssessment
            Dim disqualifying = Violations.Where(Function(v) v.IsAssessed AndAlso v.Violation IsNot Nothing AndAlso v.Violation.ViolationPenalties IsNot Nothing AndAlso
                                                    v.Violation.ViolationPenalties.Any(Function(p) p.DisqualificationPeriodRequired OrElse p.DisqualificationPeriod.GetValueOrDefault() > 0 OrElse
                                                                                                  Not String.IsNullOrEmpty(p.PermanentDisqualification))).ToList()
            If disqualifying.Count = 0 Then Return NavigateAfterVendorViolationAssessment.None
            If disqualifying.Any(Function(v) v.Violation.Category IsNot Nothing AndAlso v.Violation.Category.IndexOf("EBT", StringComparison.OrdinalIgnoreCase) >= 0) Then
                Return NavigateAfterVendorViolationAssessment.DisqualificationEBTRetailerBuy
            End If
            Return NavigateAfterVendorViolationAssessment.DisqualificationIllegalCompliance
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
