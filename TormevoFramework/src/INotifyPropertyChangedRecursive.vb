Imports System.ComponentModel

Public Interface INotifyPropertyChangedRecursive
    Inherits INotifyPropertyChanged

    Sub RaisePropertyChanged()
    ''' <summary>
    ''' The ParamArray overload accepts any number of property names in one call.
    ''' </summary>
    Sub RaisePropertyChanged(ParamArray PropertyNames() As String)
    Sub OnPropertyChanged(args As PropertyChangedEventArgs)
    ''' <summary>The ID of the comment thread kept about the object; Nothing when there is none.</summary>
    Property CommentThreadID As Integer?

End Interface
