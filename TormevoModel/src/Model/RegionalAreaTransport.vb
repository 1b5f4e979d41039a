Namespace Tormevo.Model
    ''' <summary>
    ''' Regional Area Transport record, as the view models read it.
    ''' </summary>
    Public Class RegionalAreaTransport
        Inherits ModelBase

        Public Property ClinicIDs As List(Of Integer)
        Public Property Name As String
        Public Property DisplayName As String
        Public Property TelephoneNumber As String
        Public Property PhysicalAddressString As String
        Public Property AlternateId As String
        Public Property EffectiveStartDate As Date
        Public Property EffectiveEndDate As Date
    End Class
End Namespace
