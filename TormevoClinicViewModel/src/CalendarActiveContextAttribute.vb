''' <summary>
''' Property-only attribute holding a name and a processing order, which callers may set from the
''' nested ProcessingSequence values.
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Public Class CalendarActiveContextAttribute
  Inherits Attribute

  Private m_Name As String
  ''' <summary>
  ''' Starts at 1, the number of ProcessingSequence.Standard; nothing limits it to the enum's
  ''' values.
  ''' </summary>
  Private m_ProcessSequence As Integer = 1

  Public Sub New(ByVal Name As String)
    m_Name = Name
  End Sub

  Public Property Name() As String
    Get
      Return m_Name
    End Get
    Set(ByVal value As String)
      m_Name = value
    End Set
  End Property

  Public Property ProcessSequence() As Integer
    Get
      Return m_ProcessSequence
    End Get
    Set(ByVal value As Integer)
      m_ProcessSequence = value
    End Set
  End Property

  Public Enum ProcessingSequence As Integer
    PreProcess = 0
    Standard = 1
    PostProcess = 2
  End Enum

End Class
