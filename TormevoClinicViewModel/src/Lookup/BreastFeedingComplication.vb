' Wraps Model.Lookup.BreastFeedingComplication as a LookupBase item and adds Comment and
' CommentTitle, which are held only on this wrapper.
Imports Tormevo.Model

Namespace Lookup

    Public Class BreastFeedingComplication
        Inherits LookupBase

        Public ReadOnly Property BreastFeedingComplicationModel() As Model.Lookup.BreastFeedingComplication
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.BreastFeedingComplication)
            End Get
        End Property

        ''' <summary>
        ''' Both start as Nothing, and nothing here copies them from or to the model.
        ''' </summary>
        Public Property Comment() As String
        Public Property CommentTitle() As String

        Public Sub New(ByVal BreastFeedingComplicationModel As Model.Lookup.BreastFeedingComplication)
            MyBase.New()
            Me.m_LookupBase = BreastFeedingComplicationModel
        End Sub

    End Class

End Namespace
