' Wraps Model.Lookup.FICreationStatus as a LookupBase item, so lists of it can go through
' EnsureActiveLookups and EnsureLookup and compare by ID.
Imports Tormevo.Model

Namespace Lookup

    Public Class FICreationStatus
        Inherits LookupBase

        Public ReadOnly Property FICreationStatusModel() As Model.Lookup.FICreationStatus
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.FICreationStatus)
            End Get
        End Property

        Public Sub New(ByVal FICreationStatusModel As Model.Lookup.FICreationStatus)
            MyBase.New()
            Me.m_LookupBase = FICreationStatusModel
        End Sub

    End Class

End Namespace
