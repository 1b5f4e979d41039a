Namespace Tormevo.Model

    ''' <summary>
    ''' A vendor's disqualification: from its date its authorization is disqualified, until its end
    ''' date (for good when permanent); possibly the outcome of an investigation.
    ''' </summary>
    Public Class VendorDisqualification
        Inherits ModelBase

        Public Property VendorID As Integer
        Public Property InvestigationID As Integer?
        ''' <summary>The authorization the disqualification ended (the vendor's current one when it was stored).</summary>
        Public Property VendorAuthorizationID As Integer
        Public Property DisqualificationDate As Date
        Public Property EndDate As Date?
        Public Property IsPermanent As Boolean
        Public Property Reason As String

        Public Shared Function GetVendorDisqualification(ID As Integer) As VendorDisqualification
            Return DataServicesFactory.GetVendorDataservice().GetVendorDisqualification(ID)
        End Function

        Public Shared Function GetVendorDisqualifications(VendorID As Integer) As List(Of VendorDisqualification)
            Return DataServicesFactory.GetVendorDataservice().GetVendorDisqualifications(VendorID)
        End Function

        ''' <summary>
        ''' Stores the disqualification (a new one when ID is 0), which disqualifies the vendor's current
        ''' authorization until the end date; it takes its ID.
        ''' </summary>
        Public Sub Save()
            ID = DataServicesFactory.GetVendorDataservice().SaveVendorDisqualification(Me)
        End Sub
    End Class

End Namespace
