Namespace Tormevo.Model
    ''' <summary>
    ''' Year End Close record, as the view models read it.
    ''' </summary>
    Public Class YearEndClose
        Inherits ModelBase

        Public Property FiscalYearID As Integer
        Public Property StateAgencyID As Integer
        Public Property YearClosedByAppUserID As Integer
        Public Property YearClosedOnDateTime As Date
    End Class
End Namespace
