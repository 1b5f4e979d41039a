Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Income guideline: the most a family of FamilySize may earn in a year and still be income eligible.
    ''' </summary>
    Public Class IncomeGuideline
        Inherits LookupBase
        Public Property FamilySize As Integer
        ''' <summary>The yearly income limit.</summary>
        Public Property Amount As Decimal
    End Class
End Namespace
