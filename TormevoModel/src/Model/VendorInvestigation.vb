Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Investigation record, as the view models read it.
    ''' </summary>
    Public Class VendorInvestigation
        Inherits ModelBase

        Public Property RiskReason As Lookup.NonAnalysisOpenInvestigationReason
        Public Property VendorID As Integer
        Public Property OpenDate As Date
        Public Property CaseNumber As String
        Public Property ClosedDate As Date
        Public Property InvestigationStatusID As Integer
        Public Property ClosedByAppUserID As Integer
    End Class
End Namespace
