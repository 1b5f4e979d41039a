Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic monitoring record, as the view models read it.
    ''' </summary>
    Public Class ClinicMonitoring
        Inherits ModelBase

        Public Property ClinicID As Integer
        Public Property GeneralNotes As String
        ''' <summary>
        ''' The four flags are set independently, and nothing in this class stops several of them
        ''' from being true at once.
        ''' </summary>
        Public Property IsCommunication As Boolean
        Public Property IsOnSiteMonitoring As Boolean
        Public Property IsSchedule As Boolean
        Public Property IsSelfMonitoring As Boolean
        Public Property LocalAgencyID As Integer
        Public Property LocalAgencyMonitoringID As Integer
        ''' <summary>
        ''' Each moment is held as a separate nullable date and time of day. Nothing means no value,
        ''' so a date may be set while its time is not.
        ''' </summary>
        Public Property MonitoringEndDate As Date?
        Public Property MonitoringEndRange As Date?
        Public Property MonitoringEndTime As TimeSpan?
        Public Property MonitoringStartDate As Date?
        Public Property MonitoringStartRange As Date?
        Public Property MonitoringStartTime As TimeSpan?
        Public Property MonitoringStatus As String
        ''' <summary>
        ''' The scheduled start and end follow the same date-and-time split as the monitoring fields
        ''' above.
        ''' </summary>
        Public Property ScheduledEndDate As Date?
        Public Property ScheduledEndTime As TimeSpan?
        Public Property ScheduledStartDate As Date?
        Public Property ScheduledStartTime As TimeSpan?

    End Class

End Namespace
