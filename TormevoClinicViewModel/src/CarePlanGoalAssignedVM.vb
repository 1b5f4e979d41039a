' Wraps a CarePlanGoalAssigned model, an assignment of a care plan goal to a family or to one
' individual, for display and editing. Most properties read and write straight through to the
' wrapped model, so edits change that object directly. Only Assigned, the three settable dates,
' the outcome and Description raise change notifications. Building from an existing model reloads
' its goal by CarePlanGoalID, which the goal-name property depends on. CopyValuesTo gives a second
' wrapper its own model instance.
Imports Tormevo.Model.Lookup
Imports System.ComponentModel
Imports Tormevo.Common
Imports Tormevo.Model
Imports Tormevo.Framework.BusinessModel

Public Class CarePlanGoalAssignedVM
    Inherits ViewModelBase

#Region "Constructor"

    Sub New(_Assigned As Model.CarePlanGoalAssigned)
        m_Assigned = _Assigned
        ' Replaces whatever goal object the model held with one fetched by ID, so the goal name
        ' shown is the stored one.
        m_Assigned.CarePlanGoal = Model.CarePlanGoal.GetCarePlanGoal(_Assigned.CarePlanGoalID)
    End Sub

    Sub New()
        ' A blank model has no goal loaded, so the CarePlanGoal name property needs one assigned
        ' before use.
        m_Assigned = New Model.CarePlanGoalAssigned
    End Sub

#End Region

#Region "Properties"

    Private m_Outcome As Lookup.CarePlanGoalOutcome
    Private m_Assigned As CarePlanGoalAssigned
    Private m_CreatedDate As Date

    ''' <summary>
    '''     Gets or sets the Assigned.
    ''' </summary>
    Public Property Assigned() As Model.CarePlanGoalAssigned
        Get
            Return m_Assigned
        End Get
        Set(ByVal value As Model.CarePlanGoalAssigned)
            m_Assigned = value
            Me.RaisePropertyChanged("Assigned")
        End Set
    End Property

    Public ReadOnly Property ID As Integer
        Get
            Return m_Assigned.ID
        End Get
    End Property

    Public ReadOnly Property FamilyID() As Integer?
        Get
            Return m_Assigned.FamilyID
        End Get
    End Property

    Public ReadOnly Property IndividualID() As Integer?
        Get
            Return m_Assigned.IndividualID
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            ' Assignments without an individual are shown under the label "Family".
            If m_Assigned.Individual IsNot Nothing Then
                Return m_Assigned.Individual.FullName
            Else
                Return "Family"
            End If
        End Get
    End Property

    Public Property Family() As Family
        Get
            Return m_Assigned.Family
        End Get
        Set(ByVal value As Family)
            m_Assigned.Family = value
        End Set
    End Property

    Public ReadOnly Property CreadtedDate As Date
        Get
            ' Drops the time of day, so the value compares and displays by date alone.
            Return m_Assigned.CreatedDate.Date
        End Get
    End Property

    Public Property CarePlanGoalID() As Integer
        Get
            Return m_Assigned.CarePlanGoalID
        End Get
        Set(ByVal value As Integer)
            m_Assigned.CarePlanGoalID = value
        End Set
    End Property

    Public Property CarePlanGoal As String
        Get
            ' Reads and writes the name on the nested goal model, so renaming here renames the
            ' goal object itself, as AddFreeFormGoalVM does after an edit.
            Return m_Assigned.CarePlanGoal.Name
        End Get
        Set(ByVal value As String)
            m_Assigned.CarePlanGoal.Name = value
        End Set
    End Property

    Public Property Individual As Model.Individual
        Get
            Return m_Assigned.Individual
        End Get
        Set(ByVal value As Model.Individual)
            m_Assigned.Individual = value
        End Set
    End Property

    Public Property AssignedDate() As Date
        Get
            Return m_Assigned.AssignedDate
        End Get
        Set(ByVal value As Date)
            m_Assigned.AssignedDate = value
            Me.RaisePropertyChanged("AssignedDate")
        End Set
    End Property

    Public Property TargetDate() As Date?
        Get
            Return m_Assigned.TargetDate
        End Get
        Set(ByVal value As Date?)
            m_Assigned.TargetDate = value
            Me.RaisePropertyChanged("TargetDate")
        End Set
    End Property

    Public Property OutcomeDate() As Nullable(Of Date)
        Get
            Return m_Assigned.OutcomeDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            m_Assigned.OutcomeDate = value
            Me.RaisePropertyChanged("OutcomeDate")
        End Set
    End Property

    Public Property CarePlanGoalOutcome As Lookup.CarePlanGoalOutcome
        Get
            ' A new lookup wrapper is created on every read. The setter stores only the wrapped
            ' outcome model and needs a value that is not Nothing.
            Return New Lookup.CarePlanGoalOutcome(m_Assigned.CarePlanGoalOutcome)
        End Get
        Set(ByVal value As Lookup.CarePlanGoalOutcome)
            m_Assigned.CarePlanGoalOutcome = value.CarePlanGoalOutcomeModel
            Me.RaisePropertyChanged("CarePlanGoalOutcome")
        End Set
    End Property

    Public Property Description() As String
        Get
            Return m_Assigned.Description
        End Get
        Set(ByVal value As String)
            m_Assigned.Description = value
            Me.RaisePropertyChanged("Description")
        End Set
    End Property


    Public ReadOnly Property ShortDescription As String
        Get
            ' Descriptions over 50 characters are cut to 49 characters plus "...", so a
            ' 60-character text shows as 52 characters, while one of exactly 50 is returned whole.
            ' Description must not be Nothing.
            If m_Assigned.Description.Length > 50 Then
                Return m_Assigned.Description.Substring(0, 49) + "..."
            Else
                Return m_Assigned.Description
            End If
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' ByRef lets a Nothing argument be replaced by a new wrapper that the caller then sees. The
    ''' target always receives a fresh model, not a reference to this one, filled by the model's own
    ''' CopyValuesTo.
    ''' </summary>
    Public Sub CopyValuesTo(ByRef NewCarePlanAssigned As CarePlanGoalAssignedVM)
        If NewCarePlanAssigned Is Nothing Then
            NewCarePlanAssigned = New CarePlanGoalAssignedVM
        End If
        Dim NewAssigned = New CarePlanGoalAssigned
        Me.Assigned.CopyValuesTo(NewAssigned)
        NewCarePlanAssigned.Assigned = NewAssigned
    End Sub

#End Region

End Class
