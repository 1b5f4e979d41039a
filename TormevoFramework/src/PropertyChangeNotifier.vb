' Turns a dependency property, or a property path, on a DependencyObject into a ValueChanged event
' by binding this object's own Value dependency property one-way to that source. When the bound
' value changes, WPF calls OnValueChanged, which raises ValueChanged. The source is held through a
' weak reference, so the notifier does not keep it alive. Dispose clears the binding, which stops
' further notifications.
Imports System
Imports System.Windows
Imports System.Windows.Data

Public NotInheritable Class PropertyChangeNotifier
    Inherits DependencyObject
    Implements IDisposable

    Public Sub New(ByVal propertySource As DependencyObject, ByVal path As String)
        Me.New(propertySource, New PropertyPath(path))
    End Sub

    Public Sub New(ByVal propertySource As DependencyObject,
                   ByVal [property] As DependencyProperty)
        Me.New(propertySource, New PropertyPath([property]))
    End Sub

    Public Sub New(ByVal propertySource As DependencyObject,
                   ByVal [property] As PropertyPath)

        If propertySource Is Nothing Then
            Throw New ArgumentNullException("propertySource")
        End If

        If [property] Is Nothing Then
            Throw New ArgumentNullException("property")
        End If

        ' Weak, so PropertySource returns Nothing once the source has been collected.
        Me._propertySource = New WeakReference(propertySource)

        Dim binding As Binding = New Binding()
        binding.Path = [property]
        ' One-way, so values flow from the source into Value only.
        binding.Mode = BindingMode.OneWay
        binding.Source = propertySource
        BindingOperations.SetBinding(Me, PropertyChangeNotifier.ValueProperty, binding)

    End Sub

    Public ReadOnly Property PropertySource As DependencyObject
        Get
            Try
                ' Any failure while reading the weak reference also yields Nothing.
                Return If((Me._propertySource.IsAlive),
                    TryCast(Me._propertySource.Target, DependencyObject), Nothing)

            Catch
                Return Nothing
            End Try
        End Get
    End Property

    Public Event ValueChanged As EventHandler

    'raised when underlying dependency property changes
    Public Sub RaiseValueChanged()

        RaiseEvent ValueChanged(Me, EventArgs.Empty)

    End Sub

    'implements IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose

        BindingOperations.ClearBinding(Me, PropertyChangeNotifier.ValueProperty)

    End Sub

    Public Shared ReadOnly ValueProperty As DependencyProperty =
        DependencyProperty.Register("Value",
            GetType(Object),
            GetType(PropertyChangeNotifier),
            New FrameworkPropertyMetadata(Nothing,
                AddressOf PropertyChangeNotifier.OnValueChanged))

    <System.ComponentModel.Description("Returns/sets the value of the property")>
    <System.ComponentModel.Category("Behavior")>
    <System.ComponentModel.Bindable(True)>
    Public Property Value As Object

        Get

            Return GetValue(PropertyChangeNotifier.ValueProperty)

        End Get

        Set(ByVal value As Object)

            SetValue(PropertyChangeNotifier.ValueProperty, value)

        End Set

    End Property

    ''' <summary>
    ''' Runs on every change of Value, including the first time the binding supplies a value other
    ''' than Nothing.
    ''' </summary>
    Private Shared Sub OnValueChanged(ByVal d As DependencyObject,
                                      ByVal e As DependencyPropertyChangedEventArgs)

        Dim notifier As PropertyChangeNotifier = DirectCast(d, PropertyChangeNotifier)

        If notifier IsNot Nothing Then

            notifier.RaiseValueChanged()

        End If

    End Sub

    Private _propertySource As WeakReference

End Class
