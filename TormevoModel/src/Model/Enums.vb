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

        ''' <summary>
        ''' The permission module code (in each Description) of the report category of that ID;
        ''' a category ID not listed is its own module code.
        ''' </summary>
        Public Enum ReportCategoryToNavModule
            <System.ComponentModel.Description("2")> Appointments = 2
            <System.ComponentModel.Description("3")> Scheduling = 3
        End Enum

        ''' <summary>The text of the value's Description attribute, or the value's name (its number when it has none).</summary>
        Public Shared Function GetDescription(Value As [Enum]) As String
            Return Tormevo.Framework.Enums.GetDescription(Value)
        End Function

        ''' <summary>Permission codes of the clinical summary (ClinicalSummaryControl), numbered as in SecurityCodes.Administration.vb.</summary>
        Public Enum SecurableItem
            Child_ClinicalSummary_NavigateToHealth = 974901
            Woman_ClinicalSummary_NavigateToHealth
        End Enum

    End Class

End Namespace
