Namespace Tormevo.Model

    ''' <summary>
    ''' Alert vendor record, as the view models read it.
    ''' </summary>
    Public Class AlertVendor
        Inherits ModelBase

        Public Property EndDate As Date
        Public Property IsActive As Boolean
        Public Property IsDismissed As Boolean
        Public Property StartDate As Date?
        Public Property Text As String
        Public Property Title As String
        Public Property VendorID As Integer


        ''' <summary>Every alert of the vendor, active or not.</summary>
        Public Shared Function GetAlertsforVendor(VendorID As Integer) As List(Of AlertVendor)
            Return DataServicesFactory.GetVendorDataservice().GetAlertsForVendor(VendorID)
        End Function

        ''' <summary>The vendor's alerts still in force: active and not dismissed.</summary>
        Public Shared Function GetActiveAlertsforVendor(VendorID As Integer) As List(Of AlertVendor)
            Return GetAlertsforVendor(VendorID).Where(Function(a) a.IsActive AndAlso Not a.IsDismissed).ToList()
        End Function

        Public Shared Function GetInActiveAlertsforVendor(VendorID As Integer) As List(Of AlertVendor)
            Return GetAlertsforVendor(VendorID).Where(Function(a) Not a.IsActive OrElse a.IsDismissed).ToList()
        End Function

        Public Sub Save()
            ID = DataServicesFactory.GetVendorDataservice().SaveAlertVendor(Me)
        End Sub

        Public Sub Update()
            Save()
        End Sub

    End Class

End Namespace
