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

End Class
