Namespace Tormevo.Model
    ''' <summary>
    ''' Risk Code record, as the view models read it.
    ''' </summary>
    Public Class RiskCode
        Inherits ModelBase

        Public Property Code As String
        Public Property Description As String
        Public Property DisplayRiskCode As String
        Public Property InternalSubCode As String
        Public Property IsActive As Boolean
        Public Property IsHighRisk As Boolean
        Public Property IsImplementedInSystem As Boolean
        Public Property SubCode As String

        Public Shared Function GetRiskFactorAssignmentTypes() As List(Of Lookup.RiskFactorAssignmentType)
            Return DataServicesFactory.GetCertificationDataService().GetRiskFactorAssignmentTypes()
        End Function

        ''' <summary>Saves the code's flags and how its risk factors are assigned; False when the code is not found.</summary>
        Public Shared Function UpdateRiskCodeAndRiskAssignmentType(RiskCodeID As Integer, IsHighRisk As Boolean, IsActive As Boolean, RiskFactorAssignmentTypeID As Integer) As Boolean
            Return DataServicesFactory.GetCertificationDataService().UpdateRiskCodeAndRiskAssignmentType(RiskCodeID, IsHighRisk, IsActive, RiskFactorAssignmentTypeID)
        End Function
    End Class
End Namespace
