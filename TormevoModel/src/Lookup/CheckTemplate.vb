Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Printable check background, by instrument type (Name), as printer raster data.
    ''' </summary>
    Public Class CheckTemplate
        Inherits LookupBase

        Public Property RasterData As Byte()
        Public Property VOIDRasterData As Byte()

    End Class

End Namespace
