Namespace Tormevo.Utility

    ''' <summary>
    ''' Codes the vendor screens compare with the server's IDs.
    ''' </summary>
    Public NotInheritable Class Enums

        Private Sub New()
        End Sub

        ''' <summary>Vendor authorization statuses (VendorAuthorizationStatusID).</summary>
        Public Enum VendorAuthorizationStatusType
            Authorized = 1
            Terminated = 2
            ApprovalInProgress = 3
            Disqualified = 8
        End Enum

    End Class

    ''' <summary>
    ''' The kinds of notice a communication template is written for, as the case screens queue them.
    ''' </summary>
    Public NotInheritable Class TemplateType

        Private Sub New()
        End Sub

        ''' <summary>The notices (CommunicationQueue.TemplateEnumID).</summary>
        Public Enum TemplateEnum
            FairHearingNotification = 37
        End Enum

    End Class

End Namespace
