Namespace Tormevo.Model

    ''' <summary>
    ''' Delayed signature participation record, as the view models read it.
    ''' </summary>
    Public Class DelayedSignatureParticipation
        Inherits ModelBase

        Public Property ClinicID As Integer
        Public Property DelayedSignatureIndividual As Individual
        Public Property FamilyCountyID As Integer
        Public Property FoodClassificationID As Integer
        Public Property IndividualID As Integer
        Public Property IsDeleted As Boolean
        Public Property IsDisregarded As Boolean
        Public Property IsFoster As Boolean
        Public Property IsMedicaid As Boolean
        Public Property IsMigrant As Boolean
        Public Property IsMilitary As Boolean
        Public Property OperationalParticipationMonthID As Integer
        Public Property ParticipationMonthID As Integer
        Public Property ParticipationToFoodInstruments As List(Of DelayedSignatureFoodInstrumentParticipation)
        Public Property ctPriorityLevelID As Integer

        ''' <summary>
        ''' The participations the delayed-signature entries belong to, each once (by ID, or the same object
        ''' when unsaved), each holding its entries in ParticipationToFoodInstruments.
        ''' </summary>
        Public Shared Function CreateDelayedSignatureParticipations(Entries As List(Of DelayedSignatureFoodInstrumentParticipation)) As List(Of DelayedSignatureParticipation)
            Dim result As New List(Of DelayedSignatureParticipation)
            For Each entry In If(Entries, New List(Of DelayedSignatureFoodInstrumentParticipation)).Where(Function(e) e IsNot Nothing AndAlso e.DelayedSignatureParticipation IsNot Nothing)
                Dim participation = entry.DelayedSignatureParticipation
                Dim existing = result.FirstOrDefault(Function(p) p Is participation OrElse (p.ID <> 0 AndAlso p.ID = participation.ID))
                If existing Is Nothing Then
                    existing = participation
                    existing.ParticipationToFoodInstruments = New List(Of DelayedSignatureFoodInstrumentParticipation)
                    result.Add(existing)
                End If
                existing.ParticipationToFoodInstruments.Add(entry)
            Next
            Return result
        End Function

        ''' <summary>The entries of those participations, each pointing at the one participation object of its ID.</summary>
        Public Shared Function CreateDelayedSignatureParticipationToFIs(Entries As List(Of DelayedSignatureFoodInstrumentParticipation)) As List(Of DelayedSignatureFoodInstrumentParticipation)
            Dim result As New List(Of DelayedSignatureFoodInstrumentParticipation)
            For Each participation In CreateDelayedSignatureParticipations(Entries)
                For Each entry In participation.ParticipationToFoodInstruments
                    entry.DelayedSignatureParticipation = participation
                    result.Add(entry)
                Next
            Next
            Return result
        End Function

        ''' <summary>Those of the individuals who have a delayed signature participation still pending (not deleted, not disregarded).</summary>
        Public Shared Function GetIndividualIDListWithDelayedSignatureParticipations(IndividualIDs As List(Of Integer)) As List(Of Integer)
            Return DataServicesFactory.GetFoodDataService().GetIndividualIDsWithPendingDelayedSignatureParticipations(IndividualIDs)
        End Function


        ''' <summary>
        ''' The family's participations still waiting for a signature whose food instruments have that creation
        ''' status and were issued at that clinic.
        ''' </summary>
        Public Shared Function GetDelayedSignatureParticipationsbyFamilyIdandCreationStatus(FamilyID As Integer, CreationStatus As Lookup.FICreationStatusEnum, ClinicID As Integer) As List(Of DelayedSignatureParticipation)
            Dim entries = DelayedSignatureFoodInstrumentParticipation.GetDelayedSignatureFoodInstrumentParticipations(FamilyID).
                Where(Function(e) e.FoodInstrument IsNot Nothing AndAlso e.FoodInstrument.ctFICreationStatusID = CInt(CreationStatus) AndAlso e.FoodInstrument.ClinicID.GetValueOrDefault() = ClinicID).ToList()
            Return CreateDelayedSignatureParticipations(entries)
        End Function

        ''' <summary>This participation without its entries (what an entry saved with it carries).</summary>
        Public Function WithoutEntries() As DelayedSignatureParticipation
            Dim copy = DirectCast(MemberwiseClone(), DelayedSignatureParticipation)
            copy.ParticipationToFoodInstruments = Nothing
            Return copy
        End Function

    End Class

End Namespace
