Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Bloodwork exempt reason lookup item.
    ''' </summary>
    Public Class BloodworkExemptReason
        Inherits LookupBase

    End Class

End Namespace
