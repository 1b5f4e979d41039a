Namespace Tormevo.Model

    ''' <summary>
    ''' Case file record, as the view models read it.
    ''' </summary>
    Public Class CaseFile
        Inherits ModelBase

        Public Property AppUserID As Integer?
        Public Property CaseFileNumber As Integer
        Public Property CaseInvestigations As List(Of CaseInvestigation)
        Public Property DateClosed As String
        Public Property DateOpened As String
        Public Property WICID As Integer

    End Class

End Namespace
