' Wraps a CarePlanGoalOutcome model. The constructor stores it in the inherited m_LookupBase field
' without a check, and CarePlanGoalOutcomeModel returns that field's contents.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class CarePlanGoalOutcome
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property CarePlanGoalOutcomeModel() As Tormevo.Model.Lookup.CarePlanGoalOutcome
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal CarePlanGoalOutcomeModel As Tormevo.Model.Lookup.CarePlanGoalOutcome)
            m_LookupBase = CarePlanGoalOutcomeModel
        End Sub
    End Class
End Namespace
