' Wraps a HearingType model. The constructor stores it in the inherited m_LookupBase field without
' a check, and HearingTypeModel returns that field.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class HearingType
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property HearingTypeModel() As Tormevo.Model.Lookup.HearingType
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal HearingTypeModel As Tormevo.Model.Lookup.HearingType)
            m_LookupBase = HearingTypeModel
        End Sub
    End Class
End Namespace
