Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Altitude blood work adjustment lookup item.
    ''' </summary>
    Public Class AltitudeBloodWorkAdjustment
        Inherits LookupBase

        Public Property Description As String

    End Class

End Namespace
