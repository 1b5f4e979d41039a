' Wraps a ForecastComponentType model and defines a nested Type enum tied to the model-layer
' ForecastComponentTypeEnum. The constructor fills the inherited m_LookupBase field, which
' ForecastComponentTypeModel reads.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class ForecastComponentType
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property ForecastComponentTypeModel As Tormevo.Model.Lookup.ForecastComponentType
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region

        Public Sub New(ByVal forecastComponentType As Tormevo.Model.Lookup.ForecastComponentType)
            m_LookupBase = forecastComponentType
        End Sub

        ''' <summary>The kinds of component, by their ForecastComponentType codes.</summary>
        Public Enum Type
            ''' <summary>
            ''' Takes its numeric value from RebateContractChange, so the two enums convert into
            ''' each other without changing the number.
            ''' </summary>
            RebateContract = Tormevo.Model.ForecastComponentTypeEnum.RebateContractChange
        End Enum
    End Class
End Namespace
