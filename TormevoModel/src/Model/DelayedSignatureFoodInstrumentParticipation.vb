Namespace Tormevo.Model

    ''' <summary>
    ''' Delayed signature food instrument participation record, as the view models read it.
    ''' </summary>
    Public Class DelayedSignatureFoodInstrumentParticipation
        Inherits ModelBase

        Public Property DelayedSignatureParticipation As DelayedSignatureParticipation
        Public Property FoodInstrument As FoodInstrument
        Public Property FoodInstrumentID As Integer
        Public Property FoodInstrumentParticipation As Object

        ''' <summary>The individual of the participation; 0 when the entry has none.</summary>
        Public ReadOnly Property IndividualID As Integer
            Get
                Return If(DelayedSignatureParticipation Is Nothing, 0, DelayedSignatureParticipation.IndividualID)
            End Get
        End Property

        ''' <summary>The entries of the family's food instruments still waiting for a signature.</summary>
        Public Shared Function GetDelayedSignatureFoodInstrumentParticipations(FamilyID As Integer) As List(Of DelayedSignatureFoodInstrumentParticipation)
            Return DataServicesFactory.GetFoodDataService().GetDelayedSignatureFoodInstrumentParticipations(FamilyID)
        End Function

        ''' <summary>The entries whose participation is the individual's (a foster child is looked up this way).</summary>
        Public Shared Function GetDelayedSignatureFoodInstrumentParticipationsByIndividualID(IndividualID As Integer) As List(Of DelayedSignatureFoodInstrumentParticipation)
            Return DataServicesFactory.GetFoodDataService().GetDelayedSignatureFoodInstrumentParticipationsByIndividualID(IndividualID)
        End Function

        ''' <summary>The entries of the clinic's food instruments still waiting for a signature.</summary>
        Public Shared Function GetDelayedSignatureFoodInstrumentParticipationsByClinicID(ClinicID As Integer) As List(Of DelayedSignatureFoodInstrumentParticipation)
            Return DataServicesFactory.GetFoodDataService().GetDelayedSignatureFoodInstrumentParticipationsByClinicID(ClinicID)
        End Function


        ''' <summary>Saves the entries (the food instrument each now names, with its participation).</summary>
        Public Shared Function SaveorUpdatedelayedSignatureParticipationtoFoodinstruments(Entries As List(Of DelayedSignatureFoodInstrumentParticipation)) As Boolean
            ' A new participation is saved once, so every entry of it names the same record.
            For Each participation In If(Entries, New List(Of DelayedSignatureFoodInstrumentParticipation)).Select(Function(e) e.DelayedSignatureParticipation).Where(Function(p) p IsNot Nothing AndAlso p.ID = 0).Distinct().ToList()
                participation.ID = DataServicesFactory.GetFoodDataService().SaveDelayedSignatureParticipation(participation.WithoutEntries())
            Next
            Dim toSave = If(Entries, New List(Of DelayedSignatureFoodInstrumentParticipation)).Select(Function(e) New DelayedSignatureFoodInstrumentParticipation With {
                .ID = e.ID, .FoodInstrumentID = e.FoodInstrumentID,
                .FoodInstrument = If(e.FoodInstrument IsNot Nothing AndAlso e.FoodInstrument.ID = e.FoodInstrumentID, e.FoodInstrument, Nothing),
                .DelayedSignatureParticipation = If(e.DelayedSignatureParticipation Is Nothing, Nothing, e.DelayedSignatureParticipation.WithoutEntries())}).ToList()
            Dim saved = DataServicesFactory.GetFoodDataService().SaveDelayedSignatureFoodInstrumentParticipations(toSave)
            For i As Integer = 0 To Math.Min(saved.Count, Entries.Count) - 1
                Entries(i).ID = saved(i)
            Next
            Return True
        End Function
    End Class

End Namespace
