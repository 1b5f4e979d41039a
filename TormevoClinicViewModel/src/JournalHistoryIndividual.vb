' Wraps an Individual and forwards its ID and name properties to it, so every read or write goes
' straight to the wrapped object rather than to a copy held here. Replacing Individual retargets
' all of them. With Nothing wrapped, accessing any forwarded property raises
' NullReferenceException.
Imports Tormevo.Model

Public Class JournalHistoryIndividual
    Private m_Individual As Individual
    Public Property Individual() As Individual
        Get
            Return m_Individual
        End Get
        Set(ByVal Value As Individual)
            m_Individual = Value
        End Set
    End Property
    Public Property ID() As Integer
        Get
            Return m_Individual.ID
        End Get
        Set(ByVal Value As Integer)
            m_Individual.ID = Value
        End Set
    End Property

    ''' <summary>
    ''' The name properties are Overridable, so a subclass can change how they map to the wrapped
    ''' object.
    ''' </summary>
    Public Overridable Property FirstName() As String
        Get
            Return m_Individual.FirstName
        End Get
        Set(ByVal Value As String)
            m_Individual.FirstName = Value
        End Set
    End Property


    Public Overridable Property MiddleName() As String
        Get
            Return m_Individual.MiddleName
        End Get
        Set(ByVal Value As String)
            m_Individual.MiddleName = Value
        End Set
    End Property


    Public Overridable Property LastName() As String
        Get
            Return m_Individual.LastName
        End Get
        Set(ByVal Value As String)
            m_Individual.LastName = Value
        End Set
    End Property

    Sub New(_Individual As Individual)
        m_Individual = _Individual
    End Sub

End Class
