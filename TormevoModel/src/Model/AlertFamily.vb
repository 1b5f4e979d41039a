Namespace Tormevo.Model

    ''' <summary>
    ''' Alert family record, as the view models read it.
    ''' </summary>
    Public Class AlertFamily
        Inherits ModelBase

        Public Property AlertTemplate As Lookup.AlertTemplate
        Public Property AlertTemplateID As Integer
        Public Property EndDate As Date?
        Public Property FamilyID As Integer
        Public Property IndividualID As Integer?
        Public Property IsDismissed As Boolean
        Public Property StartDate As Date
        Public Property SystemAlert As SystemAlert
        Public Property SystemAlertID As Integer
        Public Property Text As String
        Public Property Title As String

    End Class

End Namespace
