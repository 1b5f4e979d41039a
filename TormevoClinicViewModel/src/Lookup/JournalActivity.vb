' Wraps Model.Lookup.JournalActivity as a LookupBase item, with JournalActivityModel casting the
' stored model back and all other behaviour inherited from the base.
Imports Tormevo.Model

Namespace Lookup


    Public Class JournalActivity
        Inherits LookupBase

        Public ReadOnly Property JournalActivityModel() As Model.Lookup.JournalActivity
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.JournalActivity)
            End Get
        End Property

        Public Sub New(ByVal JournalActivityModel As Model.Lookup.JournalActivity)
            MyBase.New()
            Me.m_LookupBase = JournalActivityModel
        End Sub

    End Class

End Namespace
