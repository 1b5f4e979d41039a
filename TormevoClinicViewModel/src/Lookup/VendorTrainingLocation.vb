' Presents a vendor training location as a lookup. It either wraps an existing model or builds one
' from an asset's identity, name, end date and audit fields. TrainingLocationModel reads the
' stored base back with DirectCast.
Namespace Lookup
Public Class VendorTrainingLocation
    Inherits LookupBase

#Region " Properties "

    Public ReadOnly Property TrainingLocationModel As Tormevo.Model.Lookup.VendorTrainingLocation
        Get
            Return DirectCast(Me.m_LookupBase, Tormevo.Model.Lookup.VendorTrainingLocation)
        End Get
    End Property

#End Region

    Public Sub New(ByVal TrainingLocationModel As Tormevo.Model.Lookup.VendorTrainingLocation)
        m_LookupBase = TrainingLocationModel
    End Sub

    Public Sub New(ByVal TrainingAsset As Tormevo.Model.Asset)
        ' A fresh model is created even for a Nothing asset, in which case every field keeps its
        ' default value.
        Me.m_LookupBase = New Tormevo.Model.Lookup.VendorTrainingLocation
        If TrainingAsset IsNot Nothing Then
            ' The asset ID is negated, so asset 42 becomes lookup ID -42.
            Me.m_LookupBase.ID = -1 * TrainingAsset.ID
            Me.m_LookupBase.Name = TrainingAsset.Name
            ' A missing end date counts as Date.MaxValue, so the location stays active. An end
            ' date equal to TormevoDate.Today still counts as active, while an earlier date makes
            ' it inactive.
            Me.m_LookupBase.IsActive = If(TrainingAsset.EndDate, Date.MaxValue) >= Tormevo.Model.TormevoDate.Today
            Me.m_LookupBase.CreatedDate = TrainingAsset.CreatedDate
            Me.m_LookupBase.CreatedByAppUserID = TrainingAsset.CreatedByAppUserID
            Me.m_LookupBase.LastModifiedDate = TrainingAsset.LastModifiedDate
            Me.m_LookupBase.LastModifiedByAppUserID = TrainingAsset.LastModifiedByAppUserID
        End If
    End Sub
End Class
End Namespace
