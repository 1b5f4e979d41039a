Namespace Tormevo.Model
    ''' <summary>
    ''' Violation Penalty record, as the view models read it.
    ''' </summary>
    Public Class ViolationPenalty
        Public Property Occurrence As Integer
        Public Property OccurrenceLabel As String
        Public Property SanctionPoints As Integer?
        Public Property Fine As Decimal?
        ''' <summary>
        ''' GetNavigationAfterVendorViolationAssessment reads a penalty as disqualifying when this
        ''' is above 0 (Nothing counts as 0), when DisqualificationPeriodRequired is True, or when
        ''' PermanentDisqualification is a non-empty string.
        ''' </summary>
        Public Property DisqualificationPeriod As Integer?
        Public Property ViolationID As Integer
        Public Property AdministrativeFineRequired As Boolean
        Public Property WarningLetter As String
        Public Property MandatoryTraining As Boolean?
        Public Property PermanentDisqualification As String
        ''' <summary>
        ''' AllowCMP and IsAllowCMP are two separate Booleans; nothing here keeps them equal.
        ''' </summary>
        Public Property AllowCMP As Boolean
        Public Property SanctionRequired As Boolean
        Public Property DisqualificationPeriodRequired As Boolean
        Public Property IsAllowCMP As Boolean
    End Class
End Namespace
