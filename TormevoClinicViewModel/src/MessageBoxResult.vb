''' <summary>
''' Indicates the result of a <see cref="MessageWindow" />.
''' </summary>
Public Enum MessageBoxResult
    ''' <summary>No button was clicked.</summary>
    None
    ''' <summary>OK button was clicked.</summary>
    Ok
    ''' <summary>Cancel button was clicked.</summary>
    Cancel
    ''' <summary>Yes button was clicked.</summary>
    Yes
    ''' <summary>No button was clicked.</summary>
    No
    ''' <summary>Close button was clicked.</summary>
    Close
    ''' <summary>X button of Message box was clicked.</summary>
    X
    ''' <summary>Ignore button was clicked.</summary>
    Ignore


    ''' <summary>
    ''' Values run 0 to 8. None, Ok and Cancel match the WPF enum at 0 to 2, but Yes is 3 and No
    ''' is 4 here, so never cast between them.
    ''' </summary>
    ContinueResult
End Enum
