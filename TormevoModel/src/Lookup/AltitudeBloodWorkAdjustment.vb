Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Altitude blood work adjustment lookup item.
    ''' </summary>
    Public Class AltitudeBloodWorkAdjustment
        Inherits LookupBase

    End Class

End Namespace
