Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic search result: result passed between the view models and the data services.
    ''' </summary>
    Public Class ClinicSearch_Result

        Public Property AlternateId As Integer
        Public Property City As String
        Public Property ClinicName As String
        Public Property ContactName As String
        Public Property ContactNumber As Integer
        Public Property ID As Integer
        Public Property Number As Integer
        Public Property State As String
        Public Property StreetAddress1 As String
        Public Property StreetAddress2 As String
        Public Property ZipCode As String

    End Class

End Namespace
