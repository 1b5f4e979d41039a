''' <summary>
''' This attribute is used by the class that renders the classes
''' </summary>
''' <remarks></remarks>
Public Class FormRenderingAttribute
    Inherits Attribute

    Private m_elementName As String
    Private m_order As Integer

    ''' <summary>
    '''  This attribute is reponsible to pass rendering information for classes.
    ''' </summary>
    ''' <param name="elementName"></param>
    ''' <param name="order"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal elementName As String, ByVal order As Integer)
        m_elementName = elementName
        m_order = order
    End Sub

    Public ReadOnly Property ElementName() As String
        Get
            Return m_elementName
        End Get
    End Property

    Public ReadOnly Property Order() As Integer
        Get
            Return m_order
        End Get
    End Property
End Class
