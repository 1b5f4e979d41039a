' Wraps a question-type model as a lookup. At construction it copies the model's QuestionTypeID
' into a writable property of its own.
Namespace Lookup
Public Class QuestionType
    Inherits LookupBase

#Region " Properties "

    Public ReadOnly Property QuestionTypeModel() As Tormevo.Model.Lookup.QuestionType
        Get
            Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.QuestionType)
        End Get
    End Property

    Public Property QuestionTypeID() As Integer

#End Region
#Region " Constructors "

    Public Sub New(ByVal QuestionTypeModel As Tormevo.Model.Lookup.QuestionType)
        m_LookupBase = QuestionTypeModel

        ' The ID is copied only once, so later changes on either side stay independent. A Nothing
        ' model makes this line throw NullReferenceException.
        Me.QuestionTypeID = QuestionTypeModel.QuestionTypeID
    End Sub

#End Region
End Class
End Namespace
