Namespace Tormevo.Model
    ''' <summary>
    ''' Where a vendor stands for one training event (its history row is registered, attended or
    ''' cancelled); StringValue is the status text the training screens show and filter by.
    ''' </summary>
    Public Enum VendorTrainingHistoryStatus
        <Framework.Attributes.StringEnumValue("Registered")> Registered = 1
        <Framework.Attributes.StringEnumValue("Attended")> Attended = 2
        <Framework.Attributes.StringEnumValue("Cancelled")> Cancelled = 3
    End Enum
End Namespace
