' Wraps a SourceOfDrinkingWater model. The constructor stores it in the inherited m_LookupBase
' field without a check, and SourceOfDrinkingWaterModel returns that field.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class SourceOfDrinkingWater
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property SourceOfDrinkingWaterModel() As Tormevo.Model.Lookup.SourceOfDrinkingWater
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal SourceOfDrinkingWaterModel As Tormevo.Model.Lookup.SourceOfDrinkingWater)
            m_LookupBase = SourceOfDrinkingWaterModel
        End Sub
    End Class
End Namespace
