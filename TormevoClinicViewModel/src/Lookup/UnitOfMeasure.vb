' Wraps Model.Lookup.UnitOfMeasure as a LookupBase item, adding Description as another name for
' the model's Name.
Imports Tormevo.Model

Namespace Lookup

    Public Class UnitOfMeasure
        Inherits LookupBase

        Public ReadOnly Property UnitOfMeasureModel() As Model.Lookup.UnitOfMeasure
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.UnitOfMeasure)
            End Get
        End Property

        Public ReadOnly Property Description() As String
            Get
                Return m_LookupBase.Name
            End Get
        End Property

        ''' <summary>
        ''' Shadows the base ID, so it applies only through a UnitOfMeasure reference. Unlike the
        ''' base, it reads the model with no fallback for Nothing.
        ''' </summary>
        Public Shadows ReadOnly Property ID() As Integer
            Get
                Return m_LookupBase.ID
            End Get
        End Property
        Public Sub New(ByVal UnitOfMeasureModel As Model.Lookup.UnitOfMeasure)
            MyBase.New()
            Me.m_LookupBase = UnitOfMeasureModel
        End Sub
    End Class

End Namespace
