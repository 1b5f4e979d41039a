' Presents a print-label type model as a lookup entry. The constructor stores the model in the
' inherited base, and PrintLabelTypeModel casts it back to the concrete type.
Namespace Lookup
Public Class PrintLabelType
    Inherits LookupBase
#Region " Properties "

    Public ReadOnly Property PrintLabelTypeModel() As Tormevo.Model.Lookup.PrintLabelType
        Get
            Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.PrintLabelType)
        End Get
    End Property

#End Region
#Region " Constructors "

    Public Sub New(ByVal PrintLabelTypeModel As Tormevo.Model.Lookup.PrintLabelType)
		m_LookupBase = PrintLabelTypeModel
	End Sub

#End Region
End Class
End Namespace
