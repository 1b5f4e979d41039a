Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Issuance Frequency lookup value, as the view models read it.
    ''' </summary>
    Public Class IssuanceFrequency
        Inherits LookupBase
        ''' <summary>How many months of benefits one issuance covers.</summary>
        Public Property NumberOfMonths As Integer
    End Class
End Namespace
