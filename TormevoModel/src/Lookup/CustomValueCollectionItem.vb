Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' One value of a custom value collection (for example a height fraction): the Value it
    ''' stands for and the Name shown for it.
    ''' </summary>
    Public Class CustomValueCollectionItem
        Inherits LookupBase

        Public Property Value As Object
    End Class

End Namespace
