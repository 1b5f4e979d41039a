Namespace Tormevo.Model

    ''' <summary>
    ''' Fiscal year record, as the view models read it.
    ''' </summary>
    Public Class FiscalYear
        Inherits ModelBase

        Public Property Description As String
        Public Property EndDate As Date
        Public Property StartDate As Date
        Public Property YearTypeID As Integer

    End Class

End Namespace
