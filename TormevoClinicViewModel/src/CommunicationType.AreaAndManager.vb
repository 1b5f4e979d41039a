''' <summary>
''' The communication type's functional area and the level its templates are managed at.
''' </summary>
Partial Public Class CommunicationType

    Public ReadOnly Property CommunicationFunctionalAreaID As Integer
        Get
            Return m_CommunicationType.CommunicationFunctionalAreaID
        End Get
    End Property

    ''' <summary>Where its templates are kept: 1 state, 2 local agency, 3 clinic.</summary>
    Public ReadOnly Property TemplateManagerID As Integer
        Get
            Return m_CommunicationType.TemplateManagerID
        End Get
    End Property

End Class
