Imports System.ComponentModel

''' <summary>
''' Each test drives the framework's wrapper and collection types through one path and pins the
''' state flags and notifications that callers depend on.
''' </summary>
Public Class CollectionTests

    Public Class Patient
        Public Property Name As String = "new"
    End Class

    <Fact>
    Public Sub WrappedEditable_EditCommitAndCancel()
        Dim wrapper As New WrappedEditableGeneric(Of Patient)()
        Dim raised As New List(Of String)
        ' Records every PropertyChanged name so that later asserts can check that both
        ' "IsInitialized" and "Item" were raised.
        AddHandler wrapper.PropertyChanged, Sub(s, e) raised.Add(e.PropertyName)
        wrapper.InitializeItem()
        Assert.Equal("new", wrapper.Item.Name)
        Assert.False(wrapper.IsInitialized)

        wrapper.BeginEdit()
        wrapper.IsCommitPending = True
        Assert.True(wrapper.IsEditing)
        ' CancelEdit must clear both IsEditing and the IsCommitPending flag set just above, and
        ' must not mark the item initialized.
        wrapper.CancelEdit()
        Assert.False(wrapper.IsEditing)
        Assert.False(wrapper.IsCommitPending)
        Assert.False(wrapper.IsInitialized)

        wrapper.BeginEdit()
        ' Unlike CancelEdit, EndEdit both ends editing and sets IsInitialized True.
        wrapper.EndEdit()
        Assert.False(wrapper.IsEditing)
        Assert.True(wrapper.IsInitialized)
        Assert.Contains("IsInitialized", raised)
        Assert.Contains("Item", raised)

        ' Through IWrappedObject, Item takes an Object: a Patient is stored as the typed item,
        ' while a string fails the cast with InvalidCastException.
        Dim untyped As IWrappedObject = wrapper
        untyped.Item = New Patient With {.Name = "Jane"}
        Assert.Equal("Jane", wrapper.Item.Name)
        Assert.Throws(Of InvalidCastException)(Sub() untyped.Item = "not a patient")
    End Sub

    <WpfFact>
    Public Sub ObjectWrappers_WrapAndUnwrap()
        ' The constructor wraps each given Patient in order, so the names read A, B.
        Dim wrapped As New WrappedThreadSafeObservableCollection(Of Patient)({New Patient With {.Name = "A"}, New Patient With {.Name = "B"}})
        Assert.Equal({"A", "B"}, wrapped.Select(Function(w) w.Item.Name))
        Dim c As New Patient With {.Name = "C"}
        ' AddByItem and RemoveByItem take the bare item; removing wrapped(0).Item, which is A,
        ' leaves B followed by C.
        wrapped.AddByItem(c)
        wrapped.RemoveByItem(wrapped(0).Item)
        Assert.Equal({"B", "C"}, wrapped.Select(Function(w) CType(w, IWrappedObject).Item.Name))
        ' The non-generic WrappedObject holds any Object; here it holds a boxed 5.
        Dim plain As New WrappedObject With {.Item = 5}
        Assert.Equal(5, plain.Item)
    End Sub

    <WpfFact>
    Public Sub ThreadSafeCollection_RaisesChangesFromOtherThreads()
        Dim list As New ThreadSafeObservableCollection(Of Integer)()
        Dim changes As Integer
        AddHandler list.CollectionChanged, Sub(s, e) Threading.Interlocked.Increment(changes)
        ' Fifty parallel adds are each locked on the list itself, and the handler counts with
        ' Interlocked because it may run on several threads; exactly one CollectionChanged per add
        ' gives 50.
        Parallel.For(0, 50, Sub(i)
                                SyncLock list
                                    list.Add(i)
                                End SyncLock
                            End Sub)
        Assert.Equal(50, list.Count)
        Assert.Equal(50, changes)
        ' The copying constructor keeps the source order.
        Dim copy As New ThreadSafeObservableCollection(Of Integer)(New List(Of Integer) From {1, 2})
        Assert.Equal({1, 2}, copy)
        Dim target As New List(Of Object)
        ' Combine must add both strings to target; only the count of 2 is checked.
        Tormevo.Framework.Collections.Combine({"x", "y"}, target)
        Assert.Equal(2, target.Count)
    End Sub

    <WpfFact>
    Public Sub TransactableCollection_BeginsAndCancelsAnAdd()
        Dim source As New ThreadSafeObservableCollection(Of Patient)({New Patient With {.Name = "A"}})
        Dim view As New TransactableWrappedGenericCollection(Of Patient, WrappedEditableGeneric(Of Patient))(source)
        Assert.Equal({"A"}, view.Select(Function(w) w.Item.Name))
        ' BeginAdd returns a new, uninitialized wrapper and sets IsAddingNew; a second call while
        ' adding returns that same wrapper (Assert.Same), not another one.
        Dim added = CType(view.BeginAdd(), WrappedEditableGeneric(Of Patient))
        Assert.True(view.IsAddingNew)
        Assert.False(added.IsInitialized)
        Assert.Same(added, view.BeginAdd())
        ' CancelAdd drops the pending add, and SourceCount stays 1, so the uncommitted item never
        ' reached the source.
        view.CancelAdd()
        Assert.False(view.IsAddingNew)
        Assert.Equal(1, view.SourceCount)
    End Sub

    <WpfFact>
    Public Sub TransactableCollection_RaisesPropertyChangedWithoutADispatcher()
        Dim view As New TransactableWrappedGenericCollection(Of Patient, WrappedEditableGeneric(Of Patient))(New ThreadSafeObservableCollection(Of Patient)({New Patient With {.Name = "A"}}))
        Dim raised As New List(Of String)
        AddHandler view.PropertyChanged, Sub(sender, e) raised.Add(e.PropertyName)
        ' Setting NeverEmpty on a test thread with no dispatcher must still raise exactly one
        ' PropertyChanged, named "NeverEmpty".
        view.NeverEmpty = False
        Assert.Equal({"NeverEmpty"}, raised)
    End Sub

    <WpfFact>
    Public Sub TransactableCollection_KeepsACopyOfAPlainList()
        ' The list passed in is referenced nowhere else, yet after the forced collection the view
        ' must still report its one item.
        Dim view As New TransactableWrappedGenericCollection(Of Patient, WrappedEditableGeneric(Of Patient))(New List(Of Patient) From {New Patient With {.Name = "A"}})
        GC.Collect()
        Assert.Equal(1, view.SourceCount)
    End Sub

End Class
