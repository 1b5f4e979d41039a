Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Breastfeeding topic lookup item.
    ''' </summary>
    Public Class BreastfeedingTopic
        Inherits LookupBase

    End Class

End Namespace
