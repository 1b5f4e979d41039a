Namespace Tormevo.Model

    ''' <summary>
    ''' One recipient's message of a vendor communication, as the communication screens build it: the
    ''' vendor, the recipient's name and address, the values filled into the template and the files
    ''' attached.
    ''' </summary>
    Public Interface IVendorCommunicationPayload
        ReadOnly Property VendorID As Integer
        ReadOnly Property Name As String
        ReadOnly Property Address As String
        ReadOnly Property DeliveryType As CommunicationDeliveryType
        ReadOnly Property DataDictionary As Dictionary(Of String, String)
        ReadOnly Property Attachments As Dictionary(Of String, Byte())
    End Interface

End Namespace
