''' <summary>
''' Indicates the image to display on a <see cref="MessageWindow" />.
''' </summary>
Public Enum MessageBoxImage
    ''' <summary>No image will display on <see cref="MessageWindow" />.</summary>
    None
    ''' <summary>Error image will display on <see cref="MessageWindow" />.</summary>
    [Error]
    ''' <summary>Warning image will display on <see cref="MessageWindow" />.</summary>
    Exclamation
    ''' <summary>Information image will display on <see cref="MessageWindow" />.</summary>
    Information
    ''' <summary>
    ''' Values run 0 to 4 here, not the WPF MessageBoxImage values such as Error at 16, so map
    ''' by name rather than casting.
    ''' </summary>
    Question
    Warning = Exclamation
End Enum
