' Wraps a VendorCommunicationTemplateType model under the name CommunicationTemplateType. The
' constructor stores it in the inherited m_LookupBase field, and
' VendorCommunicationTemplateTypeModel returns whatever that field holds.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class CommunicationTemplateType
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property VendorCommunicationTemplateTypeModel() As Tormevo.Model.Lookup.VendorCommunicationTemplateType
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal CommunicationTemplateTypeModel As Tormevo.Model.Lookup.VendorCommunicationTemplateType)
            m_LookupBase = CommunicationTemplateTypeModel
        End Sub
    End Class
End Namespace
