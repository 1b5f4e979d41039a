Imports System.Windows

''' <summary>
''' Implements the IWrappedObject interface without additional properties
''' </summary>
Public Class WrappedObject
    Inherits DependencyObject
    Implements IWrappedObject

    ''' <summary>
    ''' Provides data binding access to the wrapped object. The setter provides
    ''' a way to wrap an object after initialization.
    ''' </summary>
    Public Shared ReadOnly ItemProperty As DependencyProperty = DependencyProperty.Register("Item", GetType(Object), GetType(WrappedObject), New PropertyMetadata(Nothing))
    ''' <summary>
    ''' WPF bindings and XAML read and write ItemProperty directly without passing through these
    ''' accessors, so any logic added here would not run for them. As with any DependencyObject,
    ''' access is limited to the thread that created the instance.
    ''' </summary>
    Public Property Item() As Object Implements IWrappedObject.Item
        Get
            Return GetValue(ItemProperty)
        End Get
        Set(value As Object)
            SetValue(ItemProperty, value)
        End Set
    End Property

End Class
