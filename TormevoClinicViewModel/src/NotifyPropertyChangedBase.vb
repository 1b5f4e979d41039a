' Raises PropertyChanged events for derived view models, either by explicit names, by a property
' expression, or for every property found on the runtime type. Each route ends in
' OnPropertyChanged, which raises the single PropertyChanged event with the object itself as
' sender.
Imports System.ComponentModel
Imports System.Windows
Imports Tormevo.Framework

Public MustInherit Class NotifyPropertyChangedBase
    Implements INotifyPropertyChangedRecursive

    Public Sub RaisePropertyChanged() Implements INotifyPropertyChangedRecursive.RaisePropertyChanged
        ' Raises one notification for each property that Reflection.FindProperties returns for the
        ' runtime type, so a derived class's properties are included.
        For Each Prop As System.Reflection.PropertyInfo In Tormevo.Framework.Reflection.FindProperties(Me.GetType())
            OnPropertyChanged(New PropertyChangedEventArgs(Prop.Name))

            If (TypeOf Prop Is INotifyPropertyChangedRecursive) AndAlso (Not DirectCast(Prop.GetValue(Me, Nothing), INotifyPropertyChangedRecursive) Is Nothing) Then
                DirectCast(Prop.GetValue(Me, Nothing), INotifyPropertyChangedRecursive).RaisePropertyChanged()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Names are raised in the order given; passing none raises nothing.
    ''' </summary>
    Public Sub RaisePropertyChanged(ParamArray PropertyNames As String()) Implements INotifyPropertyChangedRecursive.RaisePropertyChanged
        For Each PropertyName As String In PropertyNames
            OnPropertyChanged(New PropertyChangedEventArgs(PropertyName))
        Next
    End Sub

    Protected Sub RaisePropertyChanged(Of T)(propertyExpression As System.Linq.Expressions.Expression(Of System.Func(Of T)))
        ' Only a member access body, such as () => Name, yields a name; any other expression shape
        ' raises nothing.
        If propertyExpression.Body.NodeType = System.Linq.Expressions.ExpressionType.MemberAccess Then
            Dim memberExpr As System.Linq.Expressions.MemberExpression = TryCast(propertyExpression.Body, System.Linq.Expressions.MemberExpression)

            RaisePropertyChanged(memberExpr.Member.Name)
        End If
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChangedRecursive.PropertyChanged


    Public Sub OnPropertyChanged(ByVal args As System.ComponentModel.PropertyChangedEventArgs) Implements INotifyPropertyChangedRecursive.OnPropertyChanged
        RaiseEvent PropertyChanged(Me, args)
    End Sub

    ''' <summary>
    ''' The comment thread of the object as INotifyPropertyChangedRecursive gives it; private under its own
    ''' name, so the screens' own CommentThreadID properties and names stay as they are.
    ''' </summary>
    Private Property RecursiveCommentThreadID As Integer? Implements INotifyPropertyChangedRecursive.CommentThreadID

End Class
