Imports System.Windows.Input

''' <summary>
''' A command that calls the given delegates: Execute runs the action with the command parameter,
''' CanExecute asks the predicate (no predicate means always enabled). WPF re-queries CanExecute
''' through CommandManager.RequerySuggested.
''' </summary>
Public Class RelayCommand
    Implements ICommand

    Private ReadOnly m_Execute As Action(Of Object)
    Private ReadOnly m_CanExecute As Predicate(Of Object)

    Public Sub New(ByVal execute As Action(Of Object))
        Me.New(execute, Nothing)
    End Sub

    Public Sub New(ByVal execute As Action(Of Object), ByVal canExecute As Predicate(Of Object))
        If execute Is Nothing Then Throw New ArgumentNullException("execute")
        m_Execute = execute
        m_CanExecute = canExecute
    End Sub

    Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
        AddHandler(ByVal value As EventHandler)
            AddHandler CommandManager.RequerySuggested, value
        End AddHandler
        RemoveHandler(ByVal value As EventHandler)
            RemoveHandler CommandManager.RequerySuggested, value
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
        End RaiseEvent
    End Event

    Public Function CanExecute(ByVal parameter As Object) As Boolean Implements ICommand.CanExecute
        Return m_CanExecute Is Nothing OrElse m_CanExecute(parameter)
    End Function

    Public Sub Execute(ByVal parameter As Object) Implements ICommand.Execute
        m_Execute(parameter)
    End Sub

End Class
