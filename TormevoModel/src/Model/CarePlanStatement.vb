Namespace Tormevo.Model

    ''' <summary>
    ''' Care plan statement record, as the view models read it.
    ''' </summary>
    Public Class CarePlanStatement
        Inherits ModelBase

        Public Property EnteredBy As String
        Public Property FamilyID As Integer
        Public Property IndividualID As Integer
        Public Property StatementDate As Date
        Public Property SummaryStatement As String

    End Class

End Namespace
