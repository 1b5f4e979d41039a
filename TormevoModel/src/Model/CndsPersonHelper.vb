Namespace Tormevo.Model

    ''' <summary>Reading the CNDS registry's codes back into the system's values.</summary>
    Public NotInheritable Class CndsPersonHelper

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The name of the configured race whose ID the registry's race code stands for (the codes are
        ''' the race IDs, one character each, as Individual.ToCndsPerson writes them); Nothing for an
        ''' unknown code.
        ''' </summary>
        Public Shared Function GetRaceNameFromCode(RaceCode As Char) As String
            Dim race = Configuration.Current.Races.FirstOrDefault(Function(r) r.ID.ToString() = RaceCode.ToString())
            Return If(race Is Nothing, Nothing, race.Name)
        End Function

    End Class

End Namespace
