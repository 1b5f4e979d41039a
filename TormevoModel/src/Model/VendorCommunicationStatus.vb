Namespace Tormevo.Model

    ''' <summary>
    ''' Where a communication sent to a vendor stands; the text of each value is what the status
    ''' list shows and what VendorCommunication.Status holds.
    ''' </summary>
    Public Enum VendorCommunicationStatus
        <Tormevo.Framework.Attributes.StringEnumValue("None")> None = 0
        <Tormevo.Framework.Attributes.StringEnumValue("Sent")> Sent = 1
        <Tormevo.Framework.Attributes.StringEnumValue("Delivered")> Delivered = 2
        <Tormevo.Framework.Attributes.StringEnumValue("Returned")> Returned = 3
    End Enum

End Namespace
