Partial Public Class RelayCommand

    ' Set once by the constructor: the action to run, and the optional predicate that enables it.
    Private ReadOnly m_Execute As Action(Of Object)
    Private ReadOnly m_CanExecute As Predicate(Of Object)

End Class
