Namespace Tormevo.Model

    ''' <summary>
    ''' Codes shared with the server: permissions, EBT household statuses and batch processes.
    ''' </summary>
    Public NotInheritable Class Enums

        Private Sub New()
        End Sub

        ''' <summary>App permission codes the screens check.</summary>
        Public Enum Permission
            EBTCardReplacement_Allow_Update = 20070
            EBTCardDeactiavtion_Allow_Update = 20071
        End Enum

        ''' <summary>EBT household status sent with an EBA update.</summary>
        Public Enum HouseholdStatus
            CERTIFIED = 1
            NON_CERTIFIED = 2
        End Enum

        ''' <summary>IDs of the batch processes (BatchProcessLog.BatchProcessID).</summary>
        Public Enum BatchProcess
            FSDeltaCards = 1
        End Enum

    End Class

End Namespace
