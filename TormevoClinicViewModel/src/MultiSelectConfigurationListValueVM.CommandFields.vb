Partial Public Class MultiSelectConfigurationListValueVM

    ''' <summary>
    ''' Backing fields for the add and remove commands.
    ''' </summary>
    Private m_AddCommand As ICommand
    Private m_RemoveCommand As ICommand

End Class
