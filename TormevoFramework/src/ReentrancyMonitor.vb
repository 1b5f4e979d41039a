''' <summary>
''' A guard flag: CheckReentry claims the block and returns True only when it was free, and
''' ExitBlock releases it. After each successful claim, ExitBlock must be called, or every later
''' check returns False.
''' </summary>
Public Class ReentrancyMonitor
    Private m_IsBlocked As Boolean = False
    Private m_ID As Integer

    Public Sub New()

    End Sub

    Public Sub New(ByVal InitID As Integer)
        m_ID = InitID
    End Sub

    ReadOnly Property IsBlocked() As Boolean
        Get
            Return m_IsBlocked
        End Get

    End Property

    ReadOnly Property ID() As Integer
        Get
            Return m_ID

        End Get

    End Property

    Public Function CheckReentry() As Boolean
        If Me.IsBlocked = True Then
            Return False
        Else
            m_IsBlocked = True
            Return True
        End If

    End Function

    Public Sub ExitBlock()
        m_IsBlocked = False
    End Sub

End Class
