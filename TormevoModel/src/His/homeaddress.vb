Namespace Tormevo.Model.His
    ''' <summary>
    ''' homeaddress record, as the view models read it.
    ''' </summary>
    Public Class homeaddress
        Public Property street1 As String
        Public Property street2 As String
        Public Property city As String
        Public Property state As String
        Public Property zipcode As String
        Public Property datecaptured As String
    End Class
End Namespace
