''' <summary>
''' Event arguments for a signature pad exchange: a request carries a parameter string and a
''' response callback, and a response carries a success flag with an error message.
''' </summary>
Public Class SignaturePadRequestEventArgs
    Inherits EventArgs

    Public Property ParamString As String
    Public Property Callback As SignatureVM.SignaturePadResponseEventHandler

    Public Sub New(param As String, callback As SignatureVM.SignaturePadResponseEventHandler)
        ParamString = param
        ' Me is required because VB names are case-insensitive, so the parameter callback hides
        ' the Callback property.
        Me.Callback = callback
    End Sub

End Class

Public Class SignaturePadResponseEventArgs
    Inherits EventArgs

    Public Property Success As Boolean
    Public Property ErrorMessage As String


    Public Sub New(successful As Boolean, err As String)
        Success = successful
        ErrorMessage = err
    End Sub

End Class
