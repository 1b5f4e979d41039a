Namespace Tormevo.Model
    ''' <summary>
    ''' Risk code record, as the view models read it: the nutrition risk code (e.g. "383"), its sub
    ''' codes and how it is assigned.
    ''' </summary>
    Public Class RiskCode
        Inherits ModelBase

        Public Property Code As String
        Public Property SubCode As String
        Public Property InternalSubCode As String
        Public Property DisplayRiskCode As String
        Public Property Description As String
        Public Property IsHighRisk As Boolean
        Public Property IsActive As Boolean
        Public Property IsImplementedInSystem As Boolean

        Public Shared Function GetRiskFactorAssignmentTypes() As List(Of Lookup.RiskFactorAssignmentType)
            Return DataServicesFactory.GetFamilyDataservice().GetRiskFactorAssignmentTypes()
        End Function

        ''' <summary>Sets the code's high-risk and active flags and its risk factors' assignment type; True once saved.</summary>
        Public Shared Function UpdateRiskCodeAndRiskAssignmentType(RiskCodeID As Integer, IsHighRisk As Boolean, IsActive As Boolean, RiskFactorAssignmentTypeID As Integer) As Boolean
            Return DataServicesFactory.GetFamilyDataservice().UpdateRiskCodeAndRiskAssignmentType(RiskCodeID, IsHighRisk, IsActive, RiskFactorAssignmentTypeID)
        End Function
    End Class
End Namespace
