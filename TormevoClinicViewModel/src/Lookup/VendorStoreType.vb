' Wraps a VendorStoreType model. TIPCode reads and writes the model's own TIPCode, while IsChecked
' exists only on the wrapper.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class VendorStoreType
        Inherits LookupBase

        Public ReadOnly Property VendorStoreTypeModel() As Tormevo.Model.Lookup.VendorStoreType
            Get
                Return m_LookupBase
            End Get
        End Property

        Public Property TIPCode As String
            Get
                Return CType(m_LookupBase, Tormevo.Model.Lookup.VendorStoreType).TIPCode
            End Get
            Set(ByVal Value As String)
                CType(m_LookupBase, Tormevo.Model.Lookup.VendorStoreType).TIPCode = Value
            End Set
        End Property

        ''' <summary>
        ''' Held only on the wrapper, not copied from or written to the model, and starts as False.
        ''' </summary>
        Public Property IsChecked As Boolean

        Public Sub New(ByVal VendorStoreTypeModel As Tormevo.Model.Lookup.VendorStoreType)
            m_LookupBase = VendorStoreTypeModel
        End Sub
    End Class

End Namespace
