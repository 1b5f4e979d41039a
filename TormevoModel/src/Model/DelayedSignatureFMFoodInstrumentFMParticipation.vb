Namespace Tormevo.Model

    ''' <summary>
    ''' Delayed signature fm food instrument fm participation record, as the view models read it.
    ''' </summary>
    Public Class DelayedSignatureFMFoodInstrumentFMParticipation
        Inherits ModelBase

        Public Property DelayedSignatureFarmersMarketParticipation As DelayedSignatureFarmersMarketParticipation
        Public Property FarmersMarketFoodInstrument As FarmersMarketFoodInstrument
        Public Property FarmersMarketFoodInstrumentID As Integer


        ''' <summary>The entries of a foster child's farmers' market food instruments waiting for a signature.</summary>
        Public Shared Function GetDelayedSignatureFarmersMarketFoodInstrumentParticipationsByIndividualID(IndividualID As Integer) As List(Of DelayedSignatureFMFoodInstrumentFMParticipation)
            Return DataServicesFactory.GetFoodDataService().GetDelayedSignatureFMFoodInstrumentFMParticipations(Nothing, IndividualID, Nothing)
        End Function

        ''' <summary>The entries of the family's farmers' market food instruments waiting for a signature.</summary>
        Public Shared Function GetDelayedSignatureFarmersMarketFoodInstrumentParticipationsByFamilyID(FamilyID As Integer) As List(Of DelayedSignatureFMFoodInstrumentFMParticipation)
            Return DataServicesFactory.GetFoodDataService().GetDelayedSignatureFMFoodInstrumentFMParticipations(FamilyID, Nothing, Nothing)
        End Function

        ''' <summary>Takes the participation off each entry (the participations were built from the entries and are kept apart).</summary>
        Public Shared Sub ClearDelayedSignatureFarmersMarketParticipations(Entries As List(Of DelayedSignatureFMFoodInstrumentFMParticipation))
            For Each entry In If(Entries, New List(Of DelayedSignatureFMFoodInstrumentFMParticipation))
                entry.DelayedSignatureFarmersMarketParticipation = Nothing
            Next
        End Sub

        ''' <summary>Saves the entries (the farmers' market food instrument each now names).</summary>
        Public Shared Function SaveOrUpdateDelayedSignatureFMParticipationToFMFIs(Entries As List(Of DelayedSignatureFMFoodInstrumentFMParticipation)) As Boolean
            Dim toSave = If(Entries, New List(Of DelayedSignatureFMFoodInstrumentFMParticipation)).Select(Function(e) New DelayedSignatureFMFoodInstrumentFMParticipation With {
                .ID = e.ID, .FarmersMarketFoodInstrumentID = e.FarmersMarketFoodInstrumentID,
                .FarmersMarketFoodInstrument = If(e.FarmersMarketFoodInstrument IsNot Nothing AndAlso e.FarmersMarketFoodInstrument.ID = e.FarmersMarketFoodInstrumentID, e.FarmersMarketFoodInstrument, Nothing),
                .DelayedSignatureFarmersMarketParticipation = If(e.DelayedSignatureFarmersMarketParticipation Is Nothing, Nothing, e.DelayedSignatureFarmersMarketParticipation.WithoutEntries())}).ToList()
            DataServicesFactory.GetFoodDataService().SaveDelayedSignatureFMFoodInstrumentFMParticipations(toSave)
            Return True
        End Function
    End Class

End Namespace
