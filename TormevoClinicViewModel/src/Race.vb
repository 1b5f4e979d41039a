' Holds a named, numbered entry with a checked flag, and notifies listeners each time that flag is
' assigned.
Imports Database = Tormevo.Model

Public Class Race
    Private m_Name As String
    Private m_Id As Integer
    Private m_IsChecked As Boolean

    ''' <summary>
    ''' Has no arguments, so handlers must read Checked to learn the new state.
    ''' </summary>
    Public Event IsCheckedChanged()

    ''' <summary>
    ''' Stores the flag in the field directly, so the starting value raises no IsCheckedChanged.
    ''' </summary>
    Public Sub New(ByVal _Name As String, ByVal _Id As Integer, _IsChecked As Boolean)
        m_Name = _Name
        m_Id = _Id
        m_IsChecked = _IsChecked
    End Sub


    Public Property Name As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            Me.m_Name = value
        End Set
    End Property

    Public Property Id As Integer
        Get
            Return m_Id
        End Get
        Set(ByVal value As Integer)
            Me.m_Id = value
        End Set
    End Property

    Public Property Checked As Boolean
        Get
            Return Me.m_IsChecked
        End Get
        Set(ByVal value As Boolean)
            Me.m_IsChecked = value
            ' Raised after the field is stored, so handlers read the new value. It fires even when
            ' the value is unchanged.
            RaiseEvent IsCheckedChanged()
        End Set
    End Property

End Class
