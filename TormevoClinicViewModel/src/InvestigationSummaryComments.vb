''' <summary>
''' One comment of an investigation as listed in its summary: text, date and user.
''' </summary>
Public Class InvestigationSummaryComments
    Inherits ViewModelBase
    Public Property Comment As String
    ''' <summary>The comment's date, as shown (short date).</summary>
    Public Property CommentDate As String
    Public Property User As String
End Class
