''' <summary>
''' A family's basic information (languages and the like) as edited on the family screens.
''' </summary>
Public Class FamilyVM
    Inherits ViewModelBase

    Public Sub New(family As Model.Family)
        m_Family = family
    End Sub

    ''' <summary>The family being edited; the family's controls (languages and others) write into it.</summary>
    Public ReadOnly Property Family As Model.Family
        Get
            Return m_Family
        End Get
    End Property
    Private m_Family As Model.Family

    ''' <summary>Set by the family's controls when a basic-information field (such as a language) changes, so the family screen knows that part needs saving.</summary>
    Public Property IsBasicInfoUpdated As Boolean
        Get
            Return m_IsBasicInfoUpdated
        End Get
        Set(value As Boolean)
            m_IsBasicInfoUpdated = value
            RaisePropertyChanged("IsBasicInfoUpdated")
        End Set
    End Property
    Private m_IsBasicInfoUpdated As Boolean
End Class
