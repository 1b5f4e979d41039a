''' <summary>
''' This is a plain name and ID pair. It raises no change notifications, so bound views miss
''' later edits.
''' </summary>
Public Class StoreType

#Region "Declerations"

    Private m_Name As String
    Private m_ID As Integer
#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets or sets the Name
    ''' </summary>
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the Id
    ''' </summary>
    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

#End Region

End Class
