' Wraps a CarePlanGoal model for lists and the free-form goal editor, passing most properties
' through to it. It sets PageIsDirty when the checked state, the name or the family-scope flag
' actually changes. FamilyID and IsChecked live only in the wrapper, not in the model.
Imports Tormevo.Model
Imports Tormevo.Model.Lookup

Public Class CarePlanGoalVM
    Inherits ViewModelBase

    ''' <summary>
    ''' Leaves the model Nothing, so ID and the pass-through properties fail until CarePlanGoal is
    ''' set, as AddFreeFormGoalVM does in its constructor.
    ''' </summary>
    Sub New()

    End Sub

    Sub New(_CarePlanGoal As CarePlanGoal)
        m_CareplanGoal = _CarePlanGoal
    End Sub

    Private m_IsChecked As Boolean
    Private m_FamilyID As Integer

    Private m_CareplanGoal As CarePlanGoal

    Public Property CarePlanGoal As CarePlanGoal
        Get
            Return m_CareplanGoal
        End Get
        Set(value As CarePlanGoal)
            m_CareplanGoal = value
        End Set
    End Property


    Public ReadOnly Property ID() As Integer
        Get
            Return m_CareplanGoal.ID
        End Get
    End Property

    Public Property IsChecked() As Boolean
        Get
            Return m_IsChecked
        End Get
        Set(value As Boolean)
            ' Dirtiness only ever moves to True here. Setting the same value again leaves it
            ' untouched, and nothing in this class clears it.
            If Not m_IsChecked = value Then
                Me.PageIsDirty = True
            End If
            m_IsChecked = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return m_CareplanGoal.Name
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and "" as equal, so clearing a name that was
            ' never set does not mark the page dirty.
            If m_CareplanGoal.Name <> value Then
                Me.PageIsDirty = True
            End If
            m_CareplanGoal.Name = value
        End Set
    End Property

    Public Property FamilyID() As Integer
        Get
            Return m_FamilyID
        End Get
        Set(ByVal value As Integer)
            m_FamilyID = value
        End Set
    End Property

    Public Property DisplayOrder As Integer
        Get
            Return m_CareplanGoal.DisplayOrder
        End Get
        Set(value As Integer)
            m_CareplanGoal.DisplayOrder = value
        End Set
    End Property

    Public Property IsActive As Boolean
        Get
            Return m_CareplanGoal.IsActive
        End Get
        Set(value As Boolean)
            m_CareplanGoal.IsActive = value
        End Set
    End Property

    Public Property CanApplyToFamily() As Boolean
        Get
            Return m_CareplanGoal.CanApplyToFamily
        End Get
        Set(ByVal value As Boolean)
            If m_CareplanGoal.CanApplyToFamily <> value Then
                Me.PageIsDirty = True
            End If
            m_CareplanGoal.CanApplyToFamily = value
        End Set
    End Property

    Public ReadOnly Property WicCategory As List(Of Model.WicCategory)
        Get
            Return m_CareplanGoal.WicCategories
        End Get
    End Property

End Class
