' Builds one read-only display row for an update-data-item journal entry. It loads the audit
' record by the history item's ActivityId for the before and after values, and copies the
' individual's name, the description and the staff details from the history item itself.
Imports Tormevo.Model

Public Class UpdateDataItemJournalTransaction
    Inherits ViewModelBase

#Region "Properties"
    Public Property ID As Integer
    Public Property IndividualID As Integer
    Public Property IndividualName As String

    Public Property ActivityDescription As String
    Public Property ValueBeforeChange As String
    Public Property ValueAfterChange As String
    Public Property WICStaffCreatedID As Integer
    Public Property WICStaffNameCreated As String
    Public Property DateUpdated As Date
#End Region


    Public Sub New(ByVal HistoryItem As JournalTransactionHistory)


        Dim UpdateData As UpdateDataItemAudit = Certification.GetUpdateDataItemAuditByID(HistoryItem.ActivityId)
        ' The ID and creation date are read through the audit's ModelBase view, and the creation
        ' date becomes DateUpdated.
        ID = DirectCast(UpdateData, ModelBase).ID
        IndividualID = UpdateData.IndividualID
        IndividualName = HistoryItem.IndividualName
        ActivityDescription = HistoryItem.ActivityDescription
        ValueBeforeChange = UpdateData.ValueBeforeChange
        ValueAfterChange = UpdateData.ValueAfterChange

        WICStaffCreatedID = HistoryItem.WICStaffCreatedID
        WICStaffNameCreated = HistoryItem.WICStaffNameCreated

        DateUpdated = DirectCast(UpdateData, ModelBase).CreatedDate

    End Sub


End Class
