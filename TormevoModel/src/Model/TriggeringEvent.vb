Namespace Tormevo.Model
    ''' <summary>
    ''' The kinds of event that trigger violation assessment.
    ''' </summary>
    Public Class TriggeringEvent
        Public Enum TriggeringEventType
            ''' <summary>Compliance buy.</summary>
            CB
            ''' <summary>Monitoring visit.</summary>
            MV
            ''' <summary>Inventory audit.</summary>
            IA
        End Enum
    End Class
End Namespace
