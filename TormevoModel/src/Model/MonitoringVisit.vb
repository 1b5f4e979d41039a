Namespace Tormevo.Model
    ''' <summary>
    ''' Monitoring Visit record, as the view models read it.
    ''' </summary>
    Public Class MonitoringVisit
        Inherits ModelBase

        Public Property CommentThreadID As Integer?
        Public Property MonitoringVisitAssessment As Lookup.MonitoringVisitAssessment
        Public Property CompletedDate As Date
        Public Property CompletedByAppUserID As Integer?
        Public Property ctMonitoringVisitAssessmentID As Integer?
        Public Property VendorID As Integer
        Public Property DateOfVisit As Date
        Public Property lkMonitoringVisitStatusID As Integer
        Public Property lkMonitoringVisitTypeID As Integer
        Public Property ClosedByAppUserID As Integer
        Public Property ReopenedByAppUserID As Integer
        Public Property ReopenedDate As Date
        Public Property MonitoringVisitType As Lookup.MonitoringVisitType

        ''' <summary>The comments of the visit's comment thread.</summary>
        Public Function GetComments() As List(Of Comment)
            Return DataServicesFactory.GetVendorDataService().GetComments(CommentThreadID.GetValueOrDefault())
        End Function

        ''' <summary>The vendor violations assessed at the visit.</summary>
        Public Function GetAssessedVendorViolations() As List(Of VendorViolation)
            Return DataServicesFactory.GetVendorDataService().GetAssessedVendorViolations(ID)
        End Function

        ''' <summary>Stores the visit (a new one when ID is 0); a new visit takes its ID.</summary>
        Public Sub Save()
            ID = DataServicesFactory.GetVendorDataService().SaveMonitoringVisit(Me)
        End Sub

        Public Shared Function GetMonitoringVisitByID(ID As Integer) As MonitoringVisit
            Return DataServicesFactory.GetVendorDataService().GetMonitoringVisitByID(ID)
        End Function
    End Class
End Namespace
