''' <summary>
''' Membership tests on values that may be missing, e.g. a status ID against a list of status IDs.
''' </summary>
Module MembershipExtensions

    ''' <summary>True when the value is there and equals one of the given values.</summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function IsIn(Of T As Structure)(Value As T?, ParamArray Values As T()) As Boolean
        Return Value.HasValue AndAlso Values IsNot Nothing AndAlso Values.Contains(Value.Value)
    End Function

End Module
