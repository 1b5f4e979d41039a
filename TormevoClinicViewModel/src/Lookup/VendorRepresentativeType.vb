' Wraps a vendor representative type model as a lookup. The constructor stores the model in the
' inherited base, and VendorRepresentativeTypeModel casts it back to the concrete type, or yields
' Nothing.
Namespace Lookup
Public Class VendorRepresentativeType 
    Inherits LookupBase

#Region " Properties "

    Public ReadOnly Property VendorRepresentativeTypeModel() As Tormevo.Model.Lookup.VendorRepresentativeType
        Get
            Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.VendorRepresentativeType)
        End Get
    End Property

#End Region
#Region " Constructors "

    Public Sub New(ByVal VendorRepresentativeTypeModel As Tormevo.Model.Lookup.VendorRepresentativeType)
        m_LookupBase = VendorRepresentativeTypeModel
    End Sub

#End Region
End Class
End Namespace
