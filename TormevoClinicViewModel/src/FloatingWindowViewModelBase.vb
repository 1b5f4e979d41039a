' Raises property change notifications for floating window view models, either for named
' properties or for every property of the concrete type at once. The full refresh also walks into
' child view models built on this same base and refreshes them. As a result, a nested tree of view
' models updates from one call.
Imports Tormevo.Framework
Imports System.Reflection
Imports System.ComponentModel

Public Class FloatingWindowViewModelBase
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler _
                Implements INotifyPropertyChanged.PropertyChanged

    Public Sub RaisePropertyChanged()

        For Each itm As PropertyInfo In [Tormevo].Framework.Reflection.FindProperties(Me.GetType)
            OnPropertyChanged(New PropertyChangedEventArgs(itm.Name))
            ' item is a FloatingWindowViewModelBase object, then call its RaisePropertyChanged method
            If itm.PropertyType.BaseType Is GetType(FloatingWindowViewModelBase) Then
                If Not CType(itm.GetValue(Me, Nothing), FloatingWindowViewModelBase) Is Nothing Then
                    CType(itm.GetValue(Me, Nothing), FloatingWindowViewModelBase).RaisePropertyChanged()
                End If
            End If
        Next

    End Sub

    Protected Sub RaisePropertyChanged(ByVal ParamArray PropertyNames As String())
        For Each PropertyName As String In PropertyNames
            OnPropertyChanged(New PropertyChangedEventArgs(PropertyName))
        Next
    End Sub

    Protected Sub OnPropertyChanged(ByVal args As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, args)
    End Sub

End Class
