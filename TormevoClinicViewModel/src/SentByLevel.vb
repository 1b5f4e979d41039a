''' <summary>
''' Holds one sender choice. ID holds a CommunicationLevel value, and Name holds that level's
''' description. EmailAddress can be empty, for example the System level when no system from-address
''' is configured.
''' </summary>
Public Class SentByLevel
    Private m_ID As Integer
    Private m_Name As String
    Private m_EmailAddress As String

    ''' <summary>
    ''' The ID for the level of communication
    ''' </summary>
    ''' <value>Integer field </value>
    ''' <returns>Integer field </returns>
    ''' <remarks></remarks>
    Public Property ID As Integer
        Get
            Return m_ID
        End Get

        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property

    ''' <summary>
    '''  The name for the level of communication
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Property Name As String
        Get
            Return m_Name
        End Get

        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property

    ''' <summary>
    ''' Email Address for the specific level of communication
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Property EmailAddress As String
        Get
            Return m_EmailAddress
        End Get

        Set(ByVal value As String)
            m_EmailAddress = value
        End Set
    End Property
End Class
