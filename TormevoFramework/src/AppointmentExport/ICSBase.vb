' Contract for items that render themselves to text through EmitText.
Namespace AppointmentExport
Public Interface ICSBase

    Function EmitText() As String

End Interface
End Namespace
