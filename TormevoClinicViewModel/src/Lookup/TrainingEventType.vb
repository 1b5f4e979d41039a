' Wraps a TrainingEventType model. The constructor stores it in the inherited m_LookupBase field
' without a check, and TrainingEventTypeModel returns that field.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup

    Public Class TrainingEventType
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property TrainingEventTypeModel() As Tormevo.Model.Lookup.TrainingEventType
            Get
                Return m_LookupBase
            End Get
        End Property

#End Region

        Public Sub New(ByVal TrainingEventTypeModel As Tormevo.Model.Lookup.TrainingEventType)
            m_LookupBase = TrainingEventTypeModel
        End Sub

    End Class
End Namespace
