''' <summary>
''' A PasswordBox's Password is not a dependency property and can't be bound. Views set
''' PasswordBoxHelper.PasswordProperty="Password" on a PasswordBox: each change of the password is written
''' to that property of the PasswordBox's DataContext (write-only properties such as LoginVM.Password work).
''' </summary>
Public NotInheritable Class PasswordBoxHelper

    Private Sub New()
    End Sub

    Public Shared ReadOnly PasswordPropertyProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("PasswordProperty", GetType(String), GetType(PasswordBoxHelper), New PropertyMetadata(Nothing, AddressOf OnPasswordPropertyChanged))

    Public Shared Function GetPasswordProperty(Element As DependencyObject) As String
        Return CStr(Element.GetValue(PasswordPropertyProperty))
    End Function

    Public Shared Sub SetPasswordProperty(Element As DependencyObject, Value As String)
        Element.SetValue(PasswordPropertyProperty, Value)
    End Sub

    Private Shared Sub OnPasswordPropertyChanged(Sender As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Box = TryCast(Sender, PasswordBox)
        If Box Is Nothing Then Return
        RemoveHandler Box.PasswordChanged, AddressOf OnPasswordChanged
        If Not String.IsNullOrEmpty(CStr(e.NewValue)) Then AddHandler Box.PasswordChanged, AddressOf OnPasswordChanged
    End Sub

    Private Shared Sub OnPasswordChanged(Sender As Object, e As RoutedEventArgs)
        Dim Box = DirectCast(Sender, PasswordBox)
        If Box.DataContext Is Nothing Then Return
        CallByName(Box.DataContext, GetPasswordProperty(Box), CallType.Let, Box.Password)
    End Sub

End Class
