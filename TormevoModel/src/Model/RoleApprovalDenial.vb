Namespace Tormevo.Model
    ''' <summary>
    ''' Role Approval Denial record, as the view models read it.
    ''' </summary>
    Public Class RoleApprovalDenial
        Public Property Reason As String
        Public Property DeniedItems As IList(Of AppUserAppRoleClinicApproval)

        ''' <summary>
        ''' Marks the denied approvals denied (they leave the pending list) and saves them; one
        ''' status message per approval, in order. Without a reason nothing is saved and every
        ''' approval fails with that message.
        ''' </summary>
        Public Function UpdateDeniedItems() As IList(Of UpdateRecordStatusMessage)
            If DeniedItems Is Nothing OrElse DeniedItems.Count = 0 Then Return New List(Of UpdateRecordStatusMessage)
            If String.IsNullOrWhiteSpace(Reason) Then
                Return DeniedItems.Select(Function(_A) New UpdateRecordStatusMessage With {.Success = False, .RecordId = _A.ID, .StatusMessage = "Not denied", .StatusMessageDetails = "A reason for the denial is required."}).ToList()
            End If
            For Each _A In DeniedItems
                _A.IsDenied = True
                _A.DeniedReason = Reason
            Next
            Return AppUserAppRoleClinicApproval.SaveOrUpdateAppUserAppRoleClinicApprovals(DeniedItems.ToList())
        End Function
    End Class
End Namespace
