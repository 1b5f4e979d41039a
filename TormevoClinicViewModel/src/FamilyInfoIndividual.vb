''' <summary>
''' Wraps a model individual as a bindable item with Checked and Enabled flags, reading its WIC
''' category name once and its name and ID from the model on each access. Setting either flag
''' through its property raises OnSelectionChanged with this item before the property-change notice.
''' </summary>
Public Class FamilyInfoIndividual
    Inherits ViewModelBase

    Public Event OnSelectionChanged(SelectedIndividual As FamilyInfoIndividual)
    Private m_Individual As Model.Individual
    Private m_Checked As Boolean
    Dim m_WICCategory As String
    Private m_Enabled As Boolean = True
    Public Sub New(Individual As Model.Individual)
        m_Individual = Individual
        m_WICCategory = m_Individual.GetWICCategoryName
    End Sub
    Public Property Enabled As Boolean
        Get
            Return m_Enabled
        End Get
        Set(value As Boolean)
            m_Enabled = value
            ' This fires on every assignment, even when the value is unchanged, and handlers run
            ' before bindings are told of the new value.
            RaiseEvent OnSelectionChanged(Me)
            RaisePropertyChanged("Enabled")
        End Set
    End Property

    Public Property Checked As Boolean
        Get
            Return m_Checked
        End Get
        Set(value As Boolean)
            m_Checked = value
            RaiseEvent OnSelectionChanged(Me)
            RaisePropertyChanged("Checked")
        End Set
    End Property

    Public ReadOnly Property WICCategory As String
        Get
            Return m_WICCategory
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return m_Individual.FullName
        End Get
    End Property

    Public ReadOnly Property Individual As Model.Individual
        Get
            Return m_Individual
        End Get
    End Property

    Public ReadOnly Property IndividualID As Integer
        Get
            Return m_Individual.ID
        End Get
    End Property

    ''' <summary>
    ''' Updates Checked without raising OnSelectionChanged, so a handler of that event can call this
    ''' without the event firing again.
    ''' </summary>
    Public Sub UpdateIndividualSelection(IsSelected As Boolean)
        m_Checked = IsSelected
        RaisePropertyChanged("Checked")
    End Sub

End Class
