Namespace Tormevo.Model
    ''' <summary>
    ''' NTERule record, as the view models read it.
    ''' </summary>
    Public Class NTERule
        Inherits ModelBase

        ''' <summary>
        ''' The NTE rule's name; CheckNTERuleName takes a name of this kind.
        ''' </summary>
        Public Property Name As String
        Public Property NTEAlgorithmID As Integer
        Public Property AlgorithmFactor As Decimal
        ''' <summary>
        ''' Held as a String rather than a number, so any comparison against a count has to convert
        ''' it first.
        ''' </summary>
        Public Property MinimumCountToAutomaticallyAccept As String
        Public Property ActiveDate As Date
        ''' <summary>
        ''' Points at an NTEDataInput, the input the rule is computed from.
        ''' </summary>
        Public Property NTEDataInputID As Integer
        Public Property SpanInDays As Integer
        Public Property AlertPercentageThreshold As Decimal
        ''' <summary>
        ''' Shared, so the rule to store is passed in rather than taken from Me. It returns the
        ''' Integer the vendor data service gives back and does not set the rule's ID.
        ''' </summary>
        Public Shared Function AddOrUpdateNteRule(NTERule As NTERule) As Integer
            Return DataServicesFactory.GetVendorDataService().AddOrUpdateNteRule(NTERule)
        End Function

        ''' <summary>
        ''' Only forwards the name to the vendor data service, which decides what the Boolean means.
        ''' </summary>
        Public Shared Function CheckNTERuleName(RuleName As String) As Boolean
            Return DataServicesFactory.GetVendorDataService().CheckNTERuleName(RuleName)
        End Function

        ''' <summary>
        ''' The parameter named NTERuleSetID is passed unchanged to the service as the lookup key.
        ''' </summary>
        Public Shared Function GetNteRule(NTERuleSetID As Integer) As NTERule
            Return DataServicesFactory.GetVendorDataService().GetNteRule(NTERuleSetID)
        End Function
    End Class
End Namespace
