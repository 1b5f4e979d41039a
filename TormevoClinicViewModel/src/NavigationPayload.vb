' Describes a navigation request: a destination, an optional data context, an optional shell, and
' whether the data context is a newly created object.
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model

Public Class NavigationPayload
    Private m_Destination As String

    Public Property Destination() As String
        Get
            Return m_Destination
        End Get
        Set(ByVal value As String)
            m_Destination = value
        End Set
    End Property

    Private m_DataContext As Object

    Public Property DataContext() As Object
        Get
            Return m_DataContext
        End Get
        Set(ByVal value As Object)
            m_DataContext = value
        End Set
    End Property

    Private m_Shell As Shells?

    Public Property Shell() As Shells?
        Get
            Return m_Shell
        End Get
        Set(ByVal value As Shells?)
            m_Shell = value
        End Set
    End Property

    Public Property IsDataContextNewObject As Boolean = False

    ''' <summary>
    ''' Lets a plain string be used wherever a payload is expected; the string becomes Destination,
    ''' with no data context and no shell.
    ''' </summary>
    Public Shared Widening Operator CType(ByVal Value As String) As NavigationPayload
        Return New NavigationPayload With {.Destination = Value}
    End Operator

End Class
