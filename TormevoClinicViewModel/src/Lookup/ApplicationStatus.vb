' Wraps an ApplicationStatus model. The constructor puts it in the inherited m_LookupBase field
' without a check, so passing Nothing makes ApplicationStatusModel return Nothing.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class ApplicationStatus
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property ApplicationStatusModel() As Tormevo.Model.Lookup.ApplicationStatus
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal ApplicationStatusModel As Tormevo.Model.Lookup.ApplicationStatus)
            m_LookupBase = ApplicationStatusModel
        End Sub
    End Class
End Namespace
