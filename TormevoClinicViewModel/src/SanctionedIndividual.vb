''' <summary>
''' Holds a named, numbered entry with a checked flag; only changes to Checked notify listeners,
''' through the base property-change mechanism and a parameterless event.
''' </summary>
Public Class SanctionedIndividual
    Inherits ViewModelBase

    Private m_FullName As String
    Private m_Id As Integer
    Private m_IsChecked As Boolean

    Sub New()

    End Sub

    Sub New(_Name As String, _Id As Integer, _IsChecked As Boolean)
        m_FullName = _Name
        m_Id = _Id
        m_IsChecked = _IsChecked
    End Sub

    Property FullName As String
        Get
            Return m_FullName
        End Get
        Set(value As String)
            m_FullName = value
        End Set
    End Property

    Property Id As Integer
        Get
            Return m_Id
        End Get
        Set(value As Integer)
            m_Id = value
        End Set
    End Property

    Property Checked As Boolean
        Get
            Return m_IsChecked
        End Get
        Set(value As Boolean)
            m_IsChecked = value
            ' Both notifications fire on every assignment, even when the value is unchanged; the
            ' FullName and Id setters raise none.
            RaisePropertyChanged("Checked")
            RaiseEvent IsCheckedChanged()
        End Set
    End Property

    ''' <summary>
    ''' Carries no arguments, so handlers must know which instance they subscribed to.
    ''' </summary>
    Public Event IsCheckedChanged()


End Class
