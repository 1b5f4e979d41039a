' Wraps Model.Lookup.LaborMedication as a LookupBase item and adds Comment and CommentTitle.
Imports Tormevo.Model

Namespace Lookup

    Public Class LaborMedication
        Inherits LookupBase

        Public ReadOnly Property LaborMedicationModel() As Model.Lookup.LaborMedication
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.LaborMedication)
            End Get
        End Property

        ''' <summary>
        ''' Both are held only on this wrapper and stay Nothing until set, and the model is not read
        ''' or written for them.
        ''' </summary>
        Public Property Comment() As String
        Public Property CommentTitle() As String

        Public Sub New(ByVal LaborMedicationModel As Model.Lookup.LaborMedication)
            MyBase.New()
            Me.m_LookupBase = LaborMedicationModel
        End Sub

    End Class

End Namespace
