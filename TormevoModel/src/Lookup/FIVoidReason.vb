Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' FI void reason lookup item.
    ''' </summary>
    Public Class FIVoidReason
        Inherits LookupBase

        ''' <summary>The void reasons still in use, in display order.</summary>
        Public Shared Function GetActiveFIVoidReasons() As List(Of FIVoidReason)
            Return Configuration.Current.FIVoidReasons.Where(Function(_R) _R.IsActive).OrderBy(Function(_R) _R.DisplayOrder).ToList()
        End Function

    End Class

End Namespace
