Imports System.Windows

''' <summary>
''' An object that wraps another object to allow extra functionality where not available or necessary to add to object.
''' </summary>
Public Class ObjectWrapper(Of T)
    Inherits DependencyObject
    Implements IWrappedGeneric(Of T)
    Public Shared ReadOnly WrappedObjectProperty As DependencyProperty = DependencyProperty.Register("WrappedObject", GetType(T), GetType(ObjectWrapper(Of T)), New PropertyMetadata(CType(Nothing, PropertyChangedCallback)))
    Public Shared ReadOnly SelectedProperty As DependencyProperty = DependencyProperty.Register("Selected", GetType(Boolean), GetType(ObjectWrapper(Of T)), New PropertyMetadata(False))
#Region "Constructors and initiatializations"
    ''' <summary>
    ''' Basic constructor needed for WPF controls
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Constructs object, assigning its self to the provided value
    ''' </summary>
    ''' <param name="value">Object instance to be wrapped</param>
    Public Sub New(value As T)
        Me.New()
        Me.Item = value
    End Sub
    ''' <summary>
    ''' Initializes the itm to the class' default
    ''' </summary>
    Public Sub InitializeItem() Implements IWrappedGeneric(Of T).InitializeItem
        Me.Item = Activator.CreateInstance(Of T)()
    End Sub
#End Region
#Region "Properties" '(validationrules, helptext, formatedstring, selected, properties)

    ''' <summary>
    ''' The object instance being wrapped
    ''' </summary>
    Public Property Item As T
        Get
            Return GetValue(WrappedObjectProperty)
        End Get
        Set(value As T)
            SetValue(WrappedObjectProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The object instance being wrapped, under the name of its dependency property (the same as Item)
    ''' </summary>
    Public Property WrappedObject As T
        Get
            Return Item
        End Get
        Set(value As T)
            Item = value
        End Set
    End Property

    Public Property Selected As Boolean
        Get
            Return GetValue(SelectedProperty)
        End Get
        Set(value As Boolean)
            SetValue(SelectedProperty, value)
        End Set
    End Property

    Public Property ItemEx As Object Implements IWrappedObject.Item
        Get
            Return Me.Item
        End Get
        Set(value As Object)
            Me.Item = value
        End Set
    End Property
#End Region
End Class

''' <summary>
''' A collection of object wrappers used to allow one to bind a visual framework element
''' (such as a list of dependency objects) to a property of a class.
''' </summary>
<Serializable()>
Partial Public Class WrappedThreadSafeObservableCollection(Of T)
    Inherits ThreadSafeObservableCollection(Of ObjectWrapper(Of T))
#Region "Constructors"
    ''' <summary>
    ''' Creates a new instance of WrappedObservableCollection that is of type T wrappers
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Initialized()
    End Sub
    ''' <summary>
    ''' Creates a new instance of WrappedObservableCollection of type ObjectWrapper of type T loaded with a collection of type T
    ''' </summary>
    ''' <param name="collection">The objects that should be wrapped in ObjectWrapper</param>
    Public Sub New(collection As IEnumerable(Of T))
        MyBase.New(collection.Select(Function(i) New ObjectWrapper(Of T)(i)).ToList())
    End Sub
#End Region
#Region "Methods"
    ''' <summary>
    ''' Adds an Item to the collection of type T which will be wrapped in an ObjectWrapper
    ''' </summary>
    ''' <param name="item">The item to be added (of type T)</param>
    Public Sub AddByItem(ByVal item As T)
        Me.Add(New ObjectWrapper(Of T)(item))
    End Sub
    ''' <summary>
    ''' Removes a wrapped item if the wrapper's WrappedObject's value matches the provided item
    ''' </summary>
    ''' <param name="Item">The Item to be removed based on the WrappedObject property within the ObjectWrapper collection</param>
    Public Sub RemoveByItem(Item As T)
        Me.Remove((From _WrappedItem As ObjectWrapper(Of T) In Me.Items Where Object.Equals(_WrappedItem.Item, Item)).FirstOrDefault)
    End Sub
#End Region
End Class
