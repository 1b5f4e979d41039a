Public Class TemplateField

    Inherits Tormevo.Model.CommunicationTemplateFields

    '' New fields to represent view model properties duplicated to
    '' avoid confusing EF
    Private m_NavModuleName As String

    ''' <summary>
    ''' Stays Nothing until assigned, so readers must allow for a missing name.
    ''' </summary>
    Public Property NavModuleName() As String
        Get
            Return m_NavModuleName
        End Get

        Set(ByVal value As String)

            m_NavModuleName = value

        End Set
    End Property


    '' New fields to represent view model properties duplicated to
    '' avoid confusing EF
    Private m_FunctionalAreaID As Integer

    ''' <summary>
    ''' Defaults to 0 when never assigned, so a zero cannot be told apart from an unset area.
    ''' </summary>
    Public Property FunctionalAreaID() As Integer
        Get
            Return m_FunctionalAreaID
        End Get

        Set(ByVal value As Integer)

            m_FunctionalAreaID = value

        End Set
    End Property
End Class
