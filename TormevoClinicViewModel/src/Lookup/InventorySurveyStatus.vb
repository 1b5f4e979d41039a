' Wraps an InventorySurveyStatus model. The constructor stores it in the inherited m_LookupBase
' field without a check, and InventorySurveyStatusModel returns that field.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class InventorySurveyStatus
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property InventorySurveyStatusModel() As Tormevo.Model.Lookup.InventorySurveyStatus
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal InventorySurveyStatusModel As Tormevo.Model.Lookup.InventorySurveyStatus)
            m_LookupBase = InventorySurveyStatusModel
        End Sub
    End Class
End Namespace
