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


    End Class
End Namespace
