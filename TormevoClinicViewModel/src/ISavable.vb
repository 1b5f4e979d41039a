''' <summary>
''' Validate and Save each report their outcome as a Boolean.
''' </summary>
Public Interface ISavable
    Function Validate() As Boolean
    Function Save() As Boolean
End Interface
