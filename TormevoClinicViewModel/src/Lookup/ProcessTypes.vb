Namespace Lookup

    ''' <summary>
    ''' Batch processes (BatchProcessHistory.BatchProcessID) whose uploaded file a screen reads itself.
    ''' </summary>
    Public Enum BatchProcesses
        ReadnApproveRebateInvoice = 1
        ProcessTextUploadFileProcess = 2
    End Enum

    ''' <summary>
    ''' Kinds of automated processing task (AutomatedProcessingTask.AutomatedProcessingTypeID).
    ''' </summary>
    Public Enum AutomatedProcessingTypes
        FormulaSupplierRebateFiles = 25
    End Enum

    ''' <summary>
    ''' Which kind of card a card number is checked against for reuse.
    ''' </summary>
    Public Enum CardTypeAssociation
        EBT = 1
    End Enum

    ''' <summary>
    ''' Permission codes of securable pages (SecurityManager.HasAccess); FamilyView is the family folder page.
    ''' </summary>
    Public Enum Securables
        FamilyView = 10002
    End Enum

    ''' <summary>
    ''' Vendor authorization statuses (Lookup.VendorAuthorizationStatus.ID).
    ''' </summary>
    Public Enum VendorAuthorizations
        Authorized = 1
    End Enum

End Namespace
