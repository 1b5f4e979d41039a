''' <summary>
''' Indicates the buttons to display on a <see cref="MessageWindow" />.
''' </summary>
Public Enum MessageBoxButton
    ''' <summary>Display OK button.</summary>
    OK
    ''' <summary>Display OK and Cancel buttons.</summary>
    OkCancel
    ''' <summary>Display Yes and No buttons.</summary>
    YesNo
    ''' <summary>Display Yes, No and Cancel buttons.</summary>
    YesNoCancel
    ''' <summary>Display a Close button</summary>
    Close
    ''' <summary>Display OK and Ignore buttons</summary>
    OkIgnore
    ''' <summary>
    ''' Values run 0 to 6 here. YesNo is 2 and YesNoCancel 3, unlike the WPF enum of the same
    ''' name, so map by name rather than casting.
    ''' </summary>
    ContinueCancel
End Enum
