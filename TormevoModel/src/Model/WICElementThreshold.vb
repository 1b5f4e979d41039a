Namespace Tormevo.Model

    ''' <summary>
    ''' A configured threshold of a WIC data element (for example 138, the Medicaid number length):
    ''' its value as entered by the state.
    ''' </summary>
    Public Class WICElementThreshold
        Inherits ModelBase

        Public Property Name As String
        Public Property Value As String

        ''' <summary>Every configured threshold, as the data service holds them now.</summary>
        Public Shared ReadOnly Property WICElementThresholds As List(Of WICElementThreshold)
            Get
                Return DataServicesFactory.GetCommonDataservice().GetWICElementThresholds()
            End Get
        End Property

    End Class

End Namespace
