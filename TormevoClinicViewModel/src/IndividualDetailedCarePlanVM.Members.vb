''' <summary>
''' One family member's part of the detailed care plan: the member it is built for, and which
''' groups the page shows (CarePlanDetailedVM pushes its Show...Group choices down to each member).
''' </summary>
Partial Public Class IndividualDetailedCarePlanVM

    ''' <summary>
    ''' The member as passed in. m_Woman and m_Child below hold this same object when it is of that
    ''' type, and Nothing otherwise.
    ''' </summary>
    Private m_Individual As Tormevo.Model.Individual
    Private m_Woman As Tormevo.Model.Woman
    Private m_Child As Tormevo.Model.Child

    Public Sub New(Individual As Tormevo.Model.Individual, PageIsReadOnly As Boolean)
        m_Individual = Individual
        ' TryCast gives Nothing instead of throwing when the type does not match. So for a member
        ' who is not a woman, Woman returns Nothing, and callers must check for that before use.
        m_Woman = TryCast(Individual, Tormevo.Model.Woman)
        m_Child = TryCast(Individual, Tormevo.Model.Child)
        Me.PageIsReadOnly = PageIsReadOnly
    End Sub

    ''' <summary>The member when she is a woman; Nothing otherwise.</summary>
    Public ReadOnly Property Woman As Tormevo.Model.Woman
        Get
            Return m_Woman
        End Get
    End Property

    ''' <summary>The member when a child; Nothing otherwise.</summary>
    Public ReadOnly Property Child As Tormevo.Model.Child
        Get
            Return m_Child
        End Get
    End Property

    ''' <summary>
    ''' Every Show flag starts as True, so a new member shows all groups until a caller clears one.
    ''' </summary>
    Private m_ShowEcoSocialGroup As Boolean = True
    Public Property ShowEcoSocialGroup As Boolean
        Get
            Return m_ShowEcoSocialGroup
        End Get
        Set(value As Boolean)
            m_ShowEcoSocialGroup = value
            ' The event is raised even when the new value equals the old one. The string must
            ' match the property name exactly, or bound views will not refresh.
            RaisePropertyChanged("ShowEcoSocialGroup")
        End Set
    End Property

    Private m_ShowAnthroGroup As Boolean = True
    Public Property ShowAnthroGroup As Boolean
        Get
            Return m_ShowAnthroGroup
        End Get
        Set(value As Boolean)
            m_ShowAnthroGroup = value
            RaisePropertyChanged("ShowAnthroGroup")
        End Set
    End Property

    Private m_ShowClinicalGroup As Boolean = True
    Public Property ShowClinicalGroup As Boolean
        Get
            Return m_ShowClinicalGroup
        End Get
        Set(value As Boolean)
            m_ShowClinicalGroup = value
            RaisePropertyChanged("ShowClinicalGroup")
        End Set
    End Property

    Private m_ShowDietGroup As Boolean = True
    Public Property ShowDietGroup As Boolean
        Get
            Return m_ShowDietGroup
        End Get
        Set(value As Boolean)
            m_ShowDietGroup = value
            RaisePropertyChanged("ShowDietGroup")
        End Set
    End Property

    Private m_ShowGoalsGroup As Boolean = True
    Public Property ShowGoalsGroup As Boolean
        Get
            Return m_ShowGoalsGroup
        End Get
        Set(value As Boolean)
            m_ShowGoalsGroup = value
            RaisePropertyChanged("ShowGoalsGroup")
        End Set
    End Property

    Private m_ShowNutritionEducationGroup As Boolean = True
    Public Property ShowNutritionEducationGroup As Boolean
        Get
            Return m_ShowNutritionEducationGroup
        End Get
        Set(value As Boolean)
            m_ShowNutritionEducationGroup = value
            ' If this property is renamed, this string must change with it, because the name is
            ' not checked when compiled.
            RaisePropertyChanged("ShowNutritionEducationGroup")
        End Set
    End Property

    Private m_ShowCarePlanGroup As Boolean = True
    Public Property ShowCarePlanGroup As Boolean
        Get
            Return m_ShowCarePlanGroup
        End Get
        Set(value As Boolean)
            m_ShowCarePlanGroup = value
            RaisePropertyChanged("ShowCarePlanGroup")
        End Set
    End Property

    Private m_ShowRiskFactorsGroup As Boolean = True
    Public Property ShowRiskFactorsGroup As Boolean
        Get
            Return m_ShowRiskFactorsGroup
        End Get
        Set(value As Boolean)
            m_ShowRiskFactorsGroup = value
            ' This is the last of the eight group flags. Each setter stores the value before
            ' raising the event, so listeners read the new value when it fires.
            RaisePropertyChanged("ShowRiskFactorsGroup")
        End Set
    End Property

End Class
