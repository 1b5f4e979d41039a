Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Identity Document lookup value, as the view models read it.
    ''' </summary>
    Public Class IdentityDocument
        Inherits LookupBase
        ''' <summary>Who the document proves identity for: 1 anyone, 2 adults, 3 children, 4 infants (as the configuration lists split them).</summary>
        Public Property IdentityDocumentTypeID As Integer
        ''' <summary>The choice that stands for "no proof shown".</summary>
        Public Property IsNoProof As Boolean?
    End Class
End Namespace
