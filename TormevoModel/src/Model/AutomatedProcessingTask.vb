Namespace Tormevo.Model

    ''' <summary>
    ''' Automated processing task record, as the view models read it.
    ''' </summary>
    Public Class AutomatedProcessingTask
        Inherits ModelBase

    End Class

End Namespace
