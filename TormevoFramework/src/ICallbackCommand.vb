' Command contract adding a settable execution callback and a confirmation callback.
Imports System.Windows.Input

Public Interface ICallbackCommand
    Inherits ICommand

    Property ExecutionCallback As Action(Of Object)

    Sub ConfirmationCallback(ByVal value As Object)

End Interface
