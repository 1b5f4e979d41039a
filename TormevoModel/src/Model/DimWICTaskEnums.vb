Namespace Tormevo.Model

    ''' <summary>
    ''' IDs of the WIC task statuses (dimWICTaskStatus); 3 is the Closed status WICTask writes.
    ''' </summary>
    Public Enum DimWICTaskStatusEnum
        Closed = 3
    End Enum

    ''' <summary>
    ''' IDs of the WIC task types (dimWICTaskType) that staff education closes when its record is saved.
    ''' </summary>
    Public Enum DimWICTaskTypeEnum
        HistoricalAdwAdjustment = 29
        AdditionalInfoRequested = 30
        ReviewPendingApprovalEducation = 31
        AdultWaiverRenewal = 32
    End Enum

End Namespace
