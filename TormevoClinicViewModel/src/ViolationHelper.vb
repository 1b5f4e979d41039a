' Wraps a Model.Violation for editing. Most properties read and write straight through to the
' wrapped model, so changes land on it at once. ViolationCategoryName is the exception: it is held
' only in the helper. Assigning ViolationModel points every pass-through property at the new
' object.
Imports Tormevo.Model
Imports System.Collections.Generic

Public Class ViolationHelper
    ''' <summary>
    ''' This is the shared backing object for all pass-through properties; if it is Nothing, reading
    ''' any of them throws NullReferenceException.
    ''' </summary>
    Private m_ViolationModel As Model.Violation

    Sub New(ViolationModel As Model.Violation)
        Me.m_ViolationModel = ViolationModel
    End Sub
    Public Property ViolationModel As Model.Violation
        Get
            Return Me.m_ViolationModel
        End Get
        Set(value As Model.Violation)
            Me.m_ViolationModel = value
        End Set
    End Property

    Public Property ID As Integer
        Get
            Return Me.m_ViolationModel.ID
        End Get
        Set(value As Integer)
            Me.m_ViolationModel.ID = value
        End Set
    End Property

    ''' <summary>
    ''' This value is stored in the helper rather than the model, so replacing ViolationModel leaves
    ''' it unchanged and the caller must keep it in step.
    ''' </summary>
    Private m_ViolationCategoryName As String
    ''' <summary>
    ''' This maps to the model's ctViolationTypeID.
    ''' </summary>
    Public Property ViolationCategoryID As Integer
        Get
            Return Me.m_ViolationModel.ctViolationTypeID
        End Get
        Set(value As Integer)
            Me.m_ViolationModel.ctViolationTypeID = value
        End Set
    End Property
    Public Property ViolationCategoryName As String
        Get
            Return Me.m_ViolationCategoryName
        End Get
        Set(value As String)
            Me.m_ViolationCategoryName = value
        End Set
    End Property

    Public Property Description As String
        Get
            Return Me.m_ViolationModel.Description
        End Get
        Set(value As String)
            Me.m_ViolationModel.Description = value
        End Set
    End Property
    ''' <summary>
    ''' This maps to the model's Category text, not to the category ID or name above.
    ''' </summary>
    Public Property Classification As String
        Get
            Return Me.m_ViolationModel.Category
        End Get
        Set(value As String)
            Me.m_ViolationModel.Category = value
        End Set
    End Property

    Public Property ReviewPeriod As Integer?
        Get
            Return Me.m_ViolationModel.ReviewPeriod
        End Get
        Set(value As Integer?)
            Me.m_ViolationModel.ReviewPeriod = value
        End Set
    End Property

    Public Property Penalties As List(Of Model.ViolationPenalty)
        Get
            ' ToList returns a fresh list on each read, so adding to or removing from it leaves
            ' the model's collection untouched; to change the model, assign Penalties instead.
            Return Me.m_ViolationModel.ViolationPenalties.ToList()
        End Get
        Set(value As List(Of Model.ViolationPenalty))
            Me.m_ViolationModel.ViolationPenalties = value
        End Set
    End Property

End Class
