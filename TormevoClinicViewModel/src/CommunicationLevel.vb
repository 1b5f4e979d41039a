''' <summary>
''' The level a communication is sent from (SentByLevel.ID); the description is the name shown.
''' </summary>
Public Enum CommunicationLevel
    <System.ComponentModel.Description("System")> System = 1
    <System.ComponentModel.Description("State")> State = 2
    <System.ComponentModel.Description("Local")> Local = 3
    <System.ComponentModel.Description("User")> User = 4
End Enum
