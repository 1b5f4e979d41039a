Imports System.ComponentModel
Imports Tormevo.Utilities
Imports System.ComponentModel.DataAnnotations

Namespace Lookup
    Public Class MedicalHome
        Inherits LookupBase

#Region "Constructor"
        Public Shadows ReadOnly Property MedicalHomeModel As Tormevo.Model.Lookup.MedicalHome
            Get
                Return m_LookupBase
            End Get
        End Property

        ''' <summary>
        ''' The model is kept by reference and not checked; MedicalHomeModel returns it, or Nothing
        ''' if Nothing came in.
        ''' </summary>
        Public Sub New(ByVal MedicalHomeModel As Tormevo.Model.Lookup.MedicalHome)
            m_LookupBase = MedicalHomeModel
        End Sub
#End Region

    End Class
End Namespace
