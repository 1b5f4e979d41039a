''' <summary>
''' One comment of an investigation as listed in its summary: text, date and user.
''' </summary>
Public Class InvestigationSummaryComments
    Inherits ViewModelBase
End Class
