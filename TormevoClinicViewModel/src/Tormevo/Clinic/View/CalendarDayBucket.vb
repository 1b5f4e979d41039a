Imports Tormevo.Clinic.ViewModel
Imports System.ComponentModel
Imports Tormevo.Framework.Reflection

Namespace Global.Tormevo.Clinic.View

#Region "CalendarTaskEngineViewModelAttribute"
    ''' <summary>
    ''' Extend types for the CalendarDayBucket with Attributes that define what ViewModel to use
    ''' and what task to send the event on.
    ''' </summary>
    ''' <remarks>
    ''' This is a class even though its inherited so that we can create stateful
    ''' shortcuts in the future
    ''' </remarks>
    <AttributeUsage(AttributeTargets.Class)>
    Public Class CalendarTaskEngineViewModelAttribute
        Inherits Attribute
        ''' <summary>
        ''' Both types are held as given; nothing checks that they fit a view model or task engine.
        ''' </summary>
        Public Sub New(ByVal ViewModelType As _
                Type, TaskEngineType As _
                Type)
            Me._ViewModelType = ViewModelType
            Me._TaskEngineType = TaskEngineType
        End Sub
        Private _ViewModelType As Type
        Private _TaskEngineType As Type


        ''' <summary>
        ''' The setters let a reader replace either type after the attribute has been built.
        ''' </summary>
        Property ViewModelType() As Type
            Get
                Return _ViewModelType
            End Get
            Set(ByVal value As Type)
                _ViewModelType = value
            End Set
        End Property

        Property TaskEngineType() As Type
            Get
                Return _TaskEngineType
            End Get
            Set(ByVal value As Type)
                _TaskEngineType = value
            End Set
        End Property

    End Class

#End Region

#Region "CalendarDayBucket"
    ''' <summary>
    ''' The Day-level settings for how the calendar should behave from a UI perspective.
    ''' Properties live here and used by the view that help dictate what is possible.
    ''' <example>
    '''   ReadOnly, maximum number of items allowed per day etc
    ''' </example>
    ''' </summary>
    Public Class CalendarDayBucket
        Implements INotifyPropertyChanged

#Region "INotifyPropertyChanged Members"
        ''' <summary>
        ''' Raise the PropertyChanged event to inform the win form model and
        ''' xaml binding that the property has changed.
        ''' </summary>
        ''' <param name="args">PropertyChangedEventArgs</param>
        Protected Sub OnPropertyChanged(ByVal args As PropertyChangedEventArgs)
            ' With no subscribers, RaiseEvent does nothing, so calling this before any binding is
            ' harmless.
            RaiseEvent PropertyChanged(Me, args)
        End Sub

        ''' <summary>
        ''' Use this after you know which properties are changed and you
        ''' don't have to look through this class or the inheriting class
        ''' to find them.
        ''' </summary>
        Public Sub RaisePropertyChanged()
            ' Passes the runtime type, so properties of an inheriting class are looked up too, not
            ' only this class's.
            For Each PropertyItem As Reflection.PropertyInfo In FindProperties(Me.GetType)
                OnPropertyChanged(New PropertyChangedEventArgs(PropertyItem.Name))
            Next
        End Sub

        ''' <summary>
        ''' Names are not checked against real properties; a misspelt name still raises, and an
        ''' empty call raises nothing.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal ParamArray PropertyNames() As String)
            For Each PropertyItem As String In PropertyNames
                OnPropertyChanged(New PropertyChangedEventArgs(PropertyItem))
            Next
        End Sub


        ''' <summary>
        ''' PropertyChanged Event to implement the INotifyPropertyChanged.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region



    End Class
#End Region

End Namespace
