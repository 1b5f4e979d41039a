Imports System.ComponentModel

Public Interface INotifyPropertyChangedRecursive
    Inherits INotifyPropertyChanged

    Sub RaisePropertyChanged()
    ''' <summary>
    ''' The ParamArray overload accepts any number of property names in one call.
    ''' </summary>
    Sub RaisePropertyChanged(ParamArray PropertyNames() As String)
    Sub OnPropertyChanged(args As PropertyChangedEventArgs)

End Interface
