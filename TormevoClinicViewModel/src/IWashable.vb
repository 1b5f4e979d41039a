' Dirty-state contract made of an IsDirty flag, a Clean method and a System.Windows.Input ICommand
' property.
Imports System.Windows.Input

Public Interface IWashable
    Property IsDirty As Boolean
    ReadOnly Property CleanCommand() As ICommand

    Sub Clean()
End Interface
