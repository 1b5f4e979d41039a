Namespace Tormevo.Model

    ''' <summary>
    ''' Delayed signature farmers market participation record, as the view models read it.
    ''' </summary>
    Public Class DelayedSignatureFarmersMarketParticipation
        Inherits ModelBase

        Public Property FarmersMarketParticipationToFarmersMarketFoodInstruments As List(Of DelayedSignatureFMFoodInstrumentFMParticipation)

        ''' <summary>The participant.</summary>
        Public Property IndividualID As Integer
        ''' <summary>The farmers' market participation waiting for the signature.</summary>
        Public Property FarmersMarketParticipation As FarmersMarketParticipation

        ''' <summary>A participation waiting for a signature, for that farmers' market food instrument.</summary>
        Public Shared Function CreateDelayedSignatureFarmersMarketParticipation(Participation As FarmersMarketParticipation, FoodInstrument As FarmersMarketFoodInstrument) As DelayedSignatureFarmersMarketParticipation
            Dim result As New DelayedSignatureFarmersMarketParticipation With {.FarmersMarketParticipation = Participation,
                                                                               .IndividualID = If(Participation Is Nothing, 0, Participation.IndividualID)}
            result.FarmersMarketParticipationToFarmersMarketFoodInstruments = New List(Of DelayedSignatureFMFoodInstrumentFMParticipation) From {
                New DelayedSignatureFMFoodInstrumentFMParticipation With {.FarmersMarketFoodInstrument = FoodInstrument, .FarmersMarketFoodInstrumentID = If(FoodInstrument Is Nothing, 0, FoodInstrument.ID)}}
            Return result
        End Function

        ''' <summary>Saves the participations with their food instrument entries.</summary>
        Public Shared Sub InsertParticipations(Participations As List(Of DelayedSignatureFarmersMarketParticipation))
            DataServicesFactory.GetFoodDataService().SaveDelayedSignatureFarmersMarketParticipations(Participations)
        End Sub

        ''' <summary>
        ''' The participations the entries belong to, each once (by ID, or the same object when unsaved), each
        ''' holding its entries.
        ''' </summary>
        Public Shared Function CreateDelayedSignatureFarmersMarketParticipations(Entries As List(Of DelayedSignatureFMFoodInstrumentFMParticipation)) As List(Of DelayedSignatureFarmersMarketParticipation)
            Dim result As New List(Of DelayedSignatureFarmersMarketParticipation)
            For Each entry In If(Entries, New List(Of DelayedSignatureFMFoodInstrumentFMParticipation)).Where(Function(e) e IsNot Nothing AndAlso e.DelayedSignatureFarmersMarketParticipation IsNot Nothing)
                Dim participation = entry.DelayedSignatureFarmersMarketParticipation
                Dim existing = result.FirstOrDefault(Function(p) p Is participation OrElse (p.ID <> 0 AndAlso p.ID = participation.ID))
                If existing Is Nothing Then
                    existing = participation
                    existing.FarmersMarketParticipationToFarmersMarketFoodInstruments = New List(Of DelayedSignatureFMFoodInstrumentFMParticipation)
                    result.Add(existing)
                End If
                existing.FarmersMarketParticipationToFarmersMarketFoodInstruments.Add(entry)
            Next
            Return result
        End Function

        ''' <summary>The entries of the clinic's farmers' market food instruments still waiting for a signature.</summary>
        Public Shared Function GetDelayedSignatureFarmersMarketFoodInstrumentParticipationsByClinicID(ClinicID As Integer) As List(Of DelayedSignatureFMFoodInstrumentFMParticipation)
            Return DataServicesFactory.GetFoodDataService().GetDelayedSignatureFMFoodInstrumentFMParticipations(Nothing, Nothing, ClinicID)
        End Function

        ''' <summary>The family's participations waiting for a signature whose food instruments have that creation status.</summary>
        Public Shared Function GetDelayedSignatureFarmersMarketParticipationsByFamilyIDAndStatus(FamilyID As Integer, CreationStatus As Lookup.FICreationStatusEnum) As List(Of DelayedSignatureFarmersMarketParticipation)
            Dim entries = DataServicesFactory.GetFoodDataService().GetDelayedSignatureFMFoodInstrumentFMParticipations(FamilyID, Nothing, Nothing).
                Where(Function(e) e.FarmersMarketFoodInstrument IsNot Nothing AndAlso e.FarmersMarketFoodInstrument.FICreationStatusID = CInt(CreationStatus)).ToList()
            Return CreateDelayedSignatureFarmersMarketParticipations(entries)
        End Function

        ''' <summary>This participation without its entries (what an entry saved with it carries).</summary>
        Public Function WithoutEntries() As DelayedSignatureFarmersMarketParticipation
            Dim copy = DirectCast(MemberwiseClone(), DelayedSignatureFarmersMarketParticipation)
            copy.FarmersMarketParticipationToFarmersMarketFoodInstruments = Nothing
            Return copy
        End Function
    End Class

End Namespace
