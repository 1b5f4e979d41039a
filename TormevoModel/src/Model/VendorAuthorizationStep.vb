Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Authorization Step record, as the view models read it.
    ''' </summary>
    Public Class VendorAuthorizationStep
        Public Property SystemDefinedVendorAuthorizationStepID As Integer?
        Public Property Comment As String
        Public Property CompletedDatetime As Date?
        Public Property UserDefinedVendorAuthorizationStep As Lookup.UserDefinedVendorAuthorizationStep
        Public Property CompletedByAppUserID As Integer
        Public Property VendorAuthorizationID As Integer
        Public Property SystemDefinedVendorAuthorizationStep As Lookup.SystemDefinedVendorAuthorizationStep
        Public Property VendorAuthorizationStepID As Integer
        Public Property IsFinished As Boolean

        ''' <summary>The step's own ID (VendorAuthorizationStepID).</summary>
        Public ReadOnly Property ID As Integer
            Get
                Return VendorAuthorizationStepID
            End Get
        End Property

        ''' <summary>Stores the step (comment, completion, finished flag) in its authorization's checklist; a step given its completion date is finished.</summary>
        Public Shared Sub UpdateVendorAuthorizationStep([Step] As VendorAuthorizationStep)
            If [Step].CompletedDatetime.HasValue Then [Step].IsFinished = True
            DataServicesFactory.GetVendorDataservice().SaveVendorAuthorizationStep([Step])
        End Sub
    End Class
End Namespace
