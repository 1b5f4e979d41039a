Namespace Tormevo.Model
    ''' <summary>
    ''' Item record, as the view models read it.
    ''' </summary>
    Public Class Item
        Inherits ModelBase

        Public Property ProductType As ProductType
        Public Property Product As Product
        Public Property Name As String
        Public Property ProductID As Integer
        Public Property WICSerialNumber As String
        Public Property ManufacturerSerialNumber As String
        Public Property ManufacturerBatchInformation As String
        Public Property ManufacturerExpirationDate As Date
        Public Property ItemID As Integer
        Public Property FICreationStatusID As Integer
        Public Property PrintDate As Date
        Public Property SignatureID As Integer
        Public Property SignatureParentGuardianCareTakerID As Integer
        Public Property SignatureProxyID As Integer
        Public Property SerialNumber As String
    End Class
End Namespace
