''' <summary>
''' Popup that sets up a mock participant for generating vendor test food instruments.
''' </summary>
Public Class FictionalParticipant
    Inherits ViewModelBase
End Class
