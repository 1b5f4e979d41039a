Namespace Tormevo.Model
    ''' <summary>
    ''' An event that can lead to vendor violations being assessed: a compliance buy, a
    ''' monitoring visit or an inventory audit.
    ''' </summary>
    Public Interface IViolationTriggeringEvent
        ReadOnly Property TriggeringEventId As Integer
        ReadOnly Property TriggeringEventTypeId As TriggeringEvent.TriggeringEventType
        Function GetUnassessedVendorViolations() As List(Of VendorViolation)
        Sub DeleteUnassessedVendorViolations(ByVal violations As List(Of VendorViolation))
        Sub SaveViolations(ByVal violations As List(Of VendorViolation))
    End Interface
End Namespace
