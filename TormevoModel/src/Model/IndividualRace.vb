Namespace Tormevo.Model
    ''' <summary>
    ''' One race reported for an individual: the individual's ID and the configured race.
    ''' </summary>
    Public Class IndividualRace
        Inherits ModelBase

        Public Property IndividualID As Integer
        Public Property Race As Lookup.Race
    End Class
End Namespace
