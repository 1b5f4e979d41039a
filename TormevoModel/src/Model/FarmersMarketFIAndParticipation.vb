Namespace Tormevo.Model

    ''' <summary>
    ''' Farmers market fi and participation: data passed between the view models and the data services.
    ''' </summary>
    Public Class FarmersMarketFIAndParticipation

        Public Property FMFoodInstruments As List(Of FarmersMarketFoodInstrument)
        Public Property Participation As FarmersMarketParticipation

        ''' <summary>
        ''' Saves the participations with their food instruments in one call: each participation's
        ''' links name the instruments saved with it.
        ''' </summary>
        Public Shared Function SaveData(Entries As List(Of FarmersMarketFIAndParticipation)) As FarmersMarketIssuanceReturnObject
            Return DataServicesFactory.GetFoodDataService().SaveFarmersMarketFIAndParticipations(If(Entries, New List(Of FarmersMarketFIAndParticipation)))
        End Function

        ''' <summary>
        ''' Gives the caller's instruments and participations (in the order they were saved) the IDs the
        ''' save returned, and their links the IDs of both.
        ''' </summary>
        Public Shared Sub PopulateIDs(ReturnObject As FarmersMarketIssuanceReturnObject, FoodInstruments As List(Of FarmersMarketFoodInstrument), Participations As List(Of FarmersMarketParticipation))
            If ReturnObject Is Nothing Then Return
            Dim instruments = If(FoodInstruments, New List(Of FarmersMarketFoodInstrument))
            For i As Integer = 0 To Math.Min(instruments.Count, ReturnObject.FarmersMarketFoodInstrumentIDs.Count) - 1
                instruments(i).ID = ReturnObject.FarmersMarketFoodInstrumentIDs(i)
            Next
            Dim next_ As Integer = 0
            Dim list = If(Participations, New List(Of FarmersMarketParticipation))
            For p As Integer = 0 To list.Count - 1
                If p < ReturnObject.FarmersMarketParticipationIDs.Count Then list(p).ID = ReturnObject.FarmersMarketParticipationIDs(p)
                For Each link In If(list(p).ParticipationToFarmersMarketFoodInstruments, New List(Of FarmersMarketFoodInstrumentParticipation))
                    link.FarmersMarketParticipationID = list(p).ID
                    If next_ < ReturnObject.FarmersMarketFoodInstrumentIDs.Count Then link.FarmersMarketFoodInstrumentID = ReturnObject.FarmersMarketFoodInstrumentIDs(next_)
                    next_ += 1
                Next
            Next
        End Sub

    End Class

End Namespace
