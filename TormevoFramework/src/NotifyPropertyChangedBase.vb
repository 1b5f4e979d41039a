Imports System.ComponentModel
Imports System.Reflection
''' <summary>
''' Raises PropertyChanged either for the names passed in or for every property that
''' Reflection.FindProperties returns for the runtime type. The parameterless overload also walks
''' into each property value that implements INotifyPropertyChangedRecursive, so nested objects
''' announce their properties too. Every raise goes through OnPropertyChanged, which fires the event
''' synchronously on the caller's thread.
''' </summary>
Public MustInherit Class NotifyPropertyChangedBase
    Implements INotifyPropertyChangedRecursive
    Public Sub RaisePropertyChanged() Implements INotifyPropertyChangedRecursive.RaisePropertyChanged
        For Each objItem As PropertyInfo In Reflection.FindProperties(Me.GetType())
            OnPropertyChanged(New PropertyChangedEventArgs(objItem.Name))
            ' The getter is read again here and on the next two lines, so a nested value is
            ' fetched up to three times, and a getter with side effects runs that often.
            If TypeOf (objItem.GetValue(Me, Nothing)) Is INotifyPropertyChangedRecursive Then
                If DirectCast(objItem.GetValue(Me, Nothing), INotifyPropertyChangedRecursive) IsNot Nothing Then
                    DirectCast(objItem.GetValue(Me, Nothing), INotifyPropertyChangedRecursive).RaisePropertyChanged()
                End If
            End If
        Next
    End Sub
    Public Sub RaisePropertyChanged(ByVal ParamArray PropertyNames As String()) Implements INotifyPropertyChangedRecursive.RaisePropertyChanged
        For Each strPropertyName As String In PropertyNames
            OnPropertyChanged(New PropertyChangedEventArgs(strPropertyName))
        Next
    End Sub
    Public Overloads Sub OnPropertyChanged(ByVal args As PropertyChangedEventArgs) Implements INotifyPropertyChangedRecursive.OnPropertyChanged
        RaiseEvent PropertyChanged(Me, args)
    End Sub
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    Public Property CommentThreadID As Integer? Implements INotifyPropertyChangedRecursive.CommentThreadID
End Class
