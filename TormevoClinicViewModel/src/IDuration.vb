''' <summary>
''' Anything that spans a start and an end time.
''' </summary>
Public Interface IDuration
    Property StartTime As DateTime
    Property EndTime As DateTime
End Interface
