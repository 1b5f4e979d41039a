Namespace Tormevo.Model
    ''' <summary>
    ''' Product Type record, as the view models read it.
    ''' </summary>
    Public Class ProductType
        Inherits ModelBase

        Public Property Item As Item
        Public Property Product As Product
        Public Property DisplayOrder As Integer
        Public Property Name As String
        Public Property TypeIdentifier As String
        Public Property IsSerialized As Boolean
        Public Property IsSystem As Boolean
        Public Property CanExpire As Boolean
        Public Property IsMaintenanceRequired As Boolean
        Public Property IsReorderThresholdRequired As Boolean
        Public Property IsIssueToWicParticipant As Boolean
        Public Property IsActive As Boolean
        Public Property Notes As String
        Public Property IsBreastPump As Boolean
        Public Property IsBreastPumpSupplies As Boolean
    End Class
End Namespace
