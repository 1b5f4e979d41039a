Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Breast feeding stopped age lookup item.
    ''' </summary>
    Public Class BreastFeedingStoppedAge
        Inherits LookupBase

        Public Property BreastFeedingStoppedAgeInWeeks As Integer

    End Class

End Namespace
