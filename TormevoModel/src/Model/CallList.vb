Namespace Tormevo.Model

    ''' <summary>
    ''' A wait-list call list, as the wait-list screens read it.
    ''' </summary>
    Public Class CallList
        Inherits ModelBase

        ''' <summary>
        ''' Whether the call list is the one in use.
        ''' </summary>
        Public Enum CallListStatus
            CURRENT = 1
            INACTIVE = 2
        End Enum

    End Class

End Namespace
