''' <summary>
''' The payload as the model's vendor communication reads it when e-mailing or printing.
''' </summary>
Partial Public Class VendorCommunicationPayload
    Implements Model.IVendorCommunicationPayload

    ''' <summary>
    ''' These interface members are private, so the model can reach them only through an
    ''' IVendorCommunicationPayload reference, and the screen's bindings only see the public
    ''' properties of the same names. Each getter simply returns that public property.
    ''' </summary>
    Private ReadOnly Property IVendorCommunicationPayload_VendorID As Integer Implements Model.IVendorCommunicationPayload.VendorID
        Get
            Return VendorID
        End Get
    End Property

    Private ReadOnly Property IVendorCommunicationPayload_Name As String Implements Model.IVendorCommunicationPayload.Name
        Get
            Return Name
        End Get
    End Property

    Private ReadOnly Property IVendorCommunicationPayload_Address As String Implements Model.IVendorCommunicationPayload.Address
        Get
            Return Address
        End Get
    End Property

    Private ReadOnly Property IVendorCommunicationPayload_DeliveryType As Model.CommunicationDeliveryType Implements Model.IVendorCommunicationPayload.DeliveryType
        Get
            Return DeliveryType
        End Get
    End Property

    ''' <summary>
    ''' The model gets the very dictionary object that DataDictionary returns, not a snapshot taken
    ''' at this point.
    ''' </summary>
    Private ReadOnly Property IVendorCommunicationPayload_DataDictionary As Dictionary(Of String, String) Implements Model.IVendorCommunicationPayload.DataDictionary
        Get
            Return DataDictionary
        End Get
    End Property

    Private ReadOnly Property IVendorCommunicationPayload_Attachments As Dictionary(Of String, Byte()) Implements Model.IVendorCommunicationPayload.Attachments
        Get
            Return Attachments
        End Get
    End Property

End Class
