Namespace Tormevo.Model

    ''' <summary>
    ''' Case investigation record, as the view models read it.
    ''' </summary>
    Public Class CaseInvestigation
        Inherits ModelBase

        Public Property CaseFileID As Integer
        Public Property CivilRightsIndicator As Boolean
        Public Property CommentThreadID As Integer?
        Public Property ctCaseInvestigationReasonID As Integer
        Public Property CaseInvestigationReason As Lookup.CaseInvestigationReason

    End Class

End Namespace
