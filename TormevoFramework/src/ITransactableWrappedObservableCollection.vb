' Contract for a notifying, enumerable collection with an add sequence of BeginAdd followed by
' CommitAdd or CancelAdd. It also exposes a pending-commit flag, the source count and the current
' add and edit items as IWrappedEditable.
Imports System.Collections.Specialized
Imports System.ComponentModel

Public Interface ITransactableWrappedObservableCollection
    Inherits INotifyPropertyChanged
    Inherits INotifyCollectionChanged
    Inherits IEnumerable

    ReadOnly Property DisplayItems As IEnumerable
    ReadOnly Property IsCommitPending As Boolean
    ReadOnly Property SourceCount As Integer

    Function BeginAdd() As Object
    Sub CommitAdd()
    Sub CancelAdd()

    Function GetCurrentAddItem() As IWrappedEditable
    Function GetCurrentEditItem() As IWrappedEditable

End Interface
