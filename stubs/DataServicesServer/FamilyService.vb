''' <summary>
''' Stand-in for the family service: participants' individual IDs, families and CNDS transaction
''' history kept in the store; DataEncode answers the value Base64-encoded (UTF-8).
''' </summary>
Public Class FamilyService
    Implements IFamilyDataService

    Public Function DataEncode(Value As String) As String Implements IFamilyDataSvc.DataEncode
        Return Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(Value))
    End Function

    Public Function GetIndividualIDByParticipantID(ParticipantID As String) As Integer? Implements IFamilyDataService.GetIndividualIDByParticipantID
        Dim id As Integer
        If IndividualIDs.TryGetValue(ParticipantID, id) Then Return id
        Return Nothing
    End Function

    Public Function GetMultipleFamilies(FamilyIDs As List(Of Integer)) As List(Of Family) Implements IFamilyDataService.GetMultipleFamilies
        Return Table(Of Family).Where(Function(f) FamilyIDs.Contains(f.ID))
    End Function

    Public Sub SaveCndsTxHistory(Record As CndsTransactionHistory) Implements IFamilyDataService.SaveCndsTxHistory
        Table(Of CndsTransactionHistory).Save(Record)
    End Sub

' b1
    Public Function GetSanctionedIndividuals(CaseSanctionID As Integer) As List(Of SanctionedIndividual) Implements IFamilyDataService.GetSanctionedIndividuals
        Dim rows = Table(Of SanctionedIndividual).Where(Function(s) s.CaseSanctionID = CaseSanctionID)
        For Each row In rows
            Dim person = Table(Of Individual).Find(row.IndividualID)
            row.IndividualName = If(person IsNot Nothing, person.FullName, Nothing)
        Next
        Return rows
    End Function

    Public Sub SaveSanctionedIndividuals(IndividualIDs As List(Of Integer), CaseSanctionID As Integer) Implements IFamilyDataService.SaveSanctionedIndividuals
        For Each row In Table(Of SanctionedIndividual).Where(Function(s) s.CaseSanctionID = CaseSanctionID)
            Table(Of SanctionedIndividual).Remove(row.ID)
        Next
        For Each individualID In IndividualIDs
            Table(Of SanctionedIndividual).Save(New SanctionedIndividual With {.CaseSanctionID = CaseSanctionID, .IndividualID = individualID})
        Next
    End Sub

    Public Function GetAlertsForFamily(FamilyID As Integer) As List(Of AlertFamily) Implements IFamilyDataService.GetAlertsForFamily
        Return Table(Of AlertFamily).Where(Function(a) a.FamilyID = FamilyID)
    End Function

    Public Function SaveAlertFamily(Alert As AlertFamily) As Integer Implements IFamilyDataService.SaveAlertFamily
        Return Table(Of AlertFamily).Save(Alert)
    End Function

End Class
