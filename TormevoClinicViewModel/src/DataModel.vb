' Wraps appointment type model objects in view models for data binding. AppointmentType exposes
' the model's fields as properties, most of which raise PropertyChanged, and it builds one child
' AppointmentTypeWicCategory wrapper for each WIC category on the model.
' AppointmentTypeDisplayOrderList is built from an AppointmentType view model and edits the
' display order of that model, reporting each change through an event. Property writes go straight
' into the wrapped model object. The wrappers keep little state of their own beyond the WIC
' category list and the selected ct appointment type.
Imports Tormevo.Model

#Region "AppointmentType"
Public Class AppointmentTypeDisplayOrderList
    Inherits ViewModelBase

    ''' <summary>
    ''' Raised only by the SelectedDisplayOrder setter, with the order before and after the change
    ''' and the model's ID. SetSelectedDisplayOrder does not raise it.
    ''' </summary>
    Public Event OnDiaplayOrderChanged(OldValue As Integer, NewValue As Integer, ChangedID As Integer)
    Private m_AppointmentType As New Model.AppointmentType
    Private m_SelectedDisplayOrder As Integer
    Public Property AppointmentType As Model.AppointmentType
        Get
            Return m_AppointmentType
        End Get
        Set(value As Model.AppointmentType)
            m_AppointmentType = value
        End Set
    End Property
    Public Property SelectedDisplayOrder() As Integer
        Get
            ' Reads the model's DisplayOrder rather than m_SelectedDisplayOrder, so changes made
            ' to the model by other code show up here.
            Return m_AppointmentType.DisplayOrder
        End Get
        Set(value As Integer)
            ' The old value is captured before any write so the event can report it. For example,
            ' changing order 3 to 1 raises (3, 1, ID).
            Dim old = m_AppointmentType.DisplayOrder
            m_SelectedDisplayOrder = value
            m_AppointmentType.DisplayOrder = m_SelectedDisplayOrder

            m_AppointmentType.DisplayOrder = value
            RaiseEvent OnDiaplayOrderChanged(old, m_AppointmentType.DisplayOrder, m_AppointmentType.ID)
            RaisePropertyChanged("SelectedDisplayOrder")
        End Set
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return m_AppointmentType.Name
        End Get
    End Property
    Public ReadOnly Property ID() As Integer
        Get
            Return m_AppointmentType.ID
        End Get
    End Property

    Public Sub New(AppointmentTypeDisplayOrder As AppointmentType)
        m_SelectedDisplayOrder = AppointmentTypeDisplayOrder.DisplayOrder
        ' Keeps the object returned by the view model's Model property, so display order edits
        ' land in that object.
        m_AppointmentType = AppointmentTypeDisplayOrder.Model
    End Sub

    ''' <summary>
    ''' Does the same write as the setter but raises no OnDiaplayOrderChanged, only PropertyChanged.
    ''' Code that reassigns orders in response to the event can call it without triggering the event
    ''' again.
    ''' </summary>
    Public Sub SetSelectedDisplayOrder(Order As Integer)
        m_SelectedDisplayOrder = Order
        m_AppointmentType.DisplayOrder = m_SelectedDisplayOrder
        RaisePropertyChanged("SelectedDisplayOrder")
    End Sub
End Class
Public Class AppointmentType
    Inherits ViewModelBase
    Private m_AppointmentType As New Model.AppointmentType
    Private m_AppointmentTypeWicCategories As New List(Of AppointmentTypeWicCategory)
    ''' <summary>
    ''' A field initializer runs on every construction, so each instance makes its own service call
    ''' to fetch the telehealth type list.
    ''' </summary>
    Private m_ctApptTypes As List(Of Model.ctApptType) = DataServicesFactory.GetAppointmentDataService().GetTelehealthAppointmentTypes()
    Private m_ctApptType As New Model.ctApptType

    ''' <summary>
    ''' Setting this swaps the wrapped object without raising PropertyChanged and without rebuilding
    ''' AppointmentTypeWicCategories from the new model.
    ''' </summary>
    Public Property Model As Model.AppointmentType
        Get
            Return m_AppointmentType
        End Get
        Set(value As Model.AppointmentType)
            m_AppointmentType = value
        End Set
    End Property

    ''' <summary>
    ''' Only replacing the whole list raises PropertyChanged; adding to or removing from the
    ''' existing list does not.
    ''' </summary>
    Public Property AppointmentTypeWicCategories As List(Of AppointmentTypeWicCategory)
        Get
            Return m_AppointmentTypeWicCategories
        End Get
        Set(value As List(Of AppointmentTypeWicCategory))
            m_AppointmentTypeWicCategories = value
            RaisePropertyChanged("AppointmentTypeWicCategories")
        End Set
    End Property

    ''' <summary>
    ''' The setters of ID, DisplayOrder and ClinicID raise no PropertyChanged, so bound views do not
    ''' refresh when these change.
    ''' </summary>
    Public Property ID() As Integer
        Get
            Return m_AppointmentType.ID
        End Get
        Set(ByVal Value As Integer)
            m_AppointmentType.ID = Value
        End Set
    End Property
    Public Property DisplayOrder() As Integer
        Get
            Return m_AppointmentType.DisplayOrder
        End Get
        Set(ByVal Value As Integer)
            m_AppointmentType.DisplayOrder = Value
        End Set
    End Property

    Public Property ClinicID() As Integer
        Get
            Return m_AppointmentType.ClinicID
        End Get
        Set(ByVal Value As Integer)
            m_AppointmentType.ClinicID = Value
        End Set
    End Property

    Public Property IncreamentalDuration() As Integer
        Get
            Return m_AppointmentType.IncreamentalDuration
        End Get
        Set(ByVal Value As Integer)
            m_AppointmentType.IncreamentalDuration = Value
            RaisePropertyChanged("IncreamentalDuration")
        End Set
    End Property

    Public Property DefaultTime() As Integer
        Get
            Return m_AppointmentType.DefaultTime
        End Get
        Set(ByVal Value As Integer)
            m_AppointmentType.DefaultTime = Value
            RaisePropertyChanged("DefaultTime")
        End Set
    End Property

    ''' <summary>
    ''' MinDuration and MaxDuration map to the model's MinimumTime and MaximumTime. The change
    ''' notifications use the view-model names, which are the names bindings see.
    ''' </summary>
    Public Property MinDuration() As Integer
        Get
            Return m_AppointmentType.MinimumTime
        End Get
        Set(ByVal Value As Integer)
            m_AppointmentType.MinimumTime = Value
            RaisePropertyChanged("MinDuration")
        End Set
    End Property

    Public Property MaxDuration() As Integer
        Get
            Return m_AppointmentType.MaximumTime
        End Get
        Set(ByVal Value As Integer)
            m_AppointmentType.MaximumTime = Value
            RaisePropertyChanged("MaxDuration")
        End Set
    End Property


    Public Property Name() As String
        Get
            Return m_AppointmentType.Name
        End Get
        Set(ByVal Value As String)
            m_AppointmentType.Name = Value
            RaisePropertyChanged("Name")
        End Set
    End Property

    Public Property IsEnabled() As Boolean
        Get
            Return m_AppointmentType.IsEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_AppointmentType.IsEnabled = Value
            RaisePropertyChanged("IsEnabled")
        End Set
    End Property

    Public Property IsAvailableOpenAccess() As Boolean
        Get
            Return m_AppointmentType.IsAvailableOpenAccess
        End Get
        Set(ByVal Value As Boolean)
            m_AppointmentType.IsAvailableOpenAccess = Value
            RaisePropertyChanged("IsAvailableOpenAccess")
        End Set
    End Property
    Public Property IsAvailableOnline() As Boolean
        Get
            Return m_AppointmentType.IsAvailableOnline
        End Get
        Set(ByVal Value As Boolean)
            m_AppointmentType.IsAvailableOnline = Value
            RaisePropertyChanged("IsAvailableOnline")
        End Set
    End Property
    Public Property IsOverbookingAllowed() As Boolean
        Get
            Return m_AppointmentType.IsOverbookingAllowed
        End Get
        Set(ByVal Value As Boolean)
            m_AppointmentType.IsOverbookingAllowed = Value
            RaisePropertyChanged("IsOverbookingAllowed")
        End Set
    End Property
    Public Property IsNonWic() As Boolean
        Get
            Return m_AppointmentType.IsNonWic
        End Get
        Set(ByVal Value As Boolean)
            m_AppointmentType.IsNonWic = Value
            RaisePropertyChanged("IsNonWic")
        End Set
    End Property

    ''' <summary>
    ''' Raises no PropertyChanged when set, and neither does IsNutritionEducationSubType.
    ''' </summary>
    Public Property IsSystemDefined() As Boolean
        Get
            Return m_AppointmentType.IsSystemDefined
        End Get
        Set(ByVal Value As Boolean)
            m_AppointmentType.IsSystemDefined = Value
        End Set
    End Property

    Public Property IsNutritionEducationSubType() As Boolean
        Get
            Return m_AppointmentType.IsNutritionEducationSubType
        End Get
        Set(ByVal Value As Boolean)
            m_AppointmentType.IsNutritionEducationSubType = Value
        End Set
    End Property

    Public ReadOnly Property ctApptTypes As List(Of Model.ctApptType)
        Get
            Return m_ctApptTypes
        End Get
    End Property

    ''' <summary>
    ''' The setter copies the chosen item's ID into the model's ctApptTypeID, so the value must not
    ''' be Nothing. The field starts as a new blank instance, not an entry from ctApptTypes.
    ''' </summary>
    Public Property ctApptType As Model.ctApptType
        Get
            Return m_ctApptType
        End Get
        Set(value As Model.ctApptType)
            m_ctApptType = value
            m_AppointmentType.ctApptTypeID = m_ctApptType.ID
            RaisePropertyChanged("ctApptType")
        End Set
    End Property

    ''' <summary>
    ''' Setting this directly leaves ctApptType unchanged, so the two can disagree until ctApptType
    ''' is assigned again.
    ''' </summary>
    Public Property ctApptTypeID As Integer
        Get
            Return m_AppointmentType.ctApptTypeID
        End Get
        Set(value As Integer)
            m_AppointmentType.ctApptTypeID = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        ' Replaces the instance made by the field initializer and leaves the WIC category list
        ' empty.
        m_AppointmentType = New Model.AppointmentType()
    End Sub

    Public Sub New(appointmentType As Model.AppointmentType)
        MyBase.New()
        m_AppointmentType = appointmentType
        ' Wraps each model category in its original order. The model's
        ' AppointmentTypeWicCategories must not be Nothing, because Select is called on it.
        m_AppointmentTypeWicCategories.AddRange(appointmentType.AppointmentTypeWicCategories.Select(Function(wicCat)
                                                                                                        Return New AppointmentTypeWicCategory(wicCat)
                                                                                                    End Function))
        RaisePropertyChanged("AppointmentTypeWicCategories")
    End Sub

    ''' <summary>
    ''' Equality rests on ID alone, so two wrappers with the same ID are equal even if their names
    ''' or durations differ.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing OrElse Not (TypeOf obj Is AppointmentType) Then
            Return False
        End If

        Dim other As AppointmentType = CType(obj, AppointmentType)
        Return other.ID = ID
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Uses the same ID as Equals so hash-based collections agree with it. Changing ID while
        ' the object sits in such a collection leaves it filed under the old hash.
        Return ID.GetHashCode()
    End Function
End Class
Public Class AppointmentTypeWicCategory
    Inherits ViewModelBase

    ''' <summary>
    ''' The parameterless constructor keeps this new blank model; the other constructor replaces it
    ''' with the given one.
    ''' </summary>
    Private m_AppointmentTypeWCModel As New Model.AppointmentTypeWicCategory()

    Public ReadOnly Property AppointmentTypeWCModel As Model.AppointmentTypeWicCategory
        Get
            Return m_AppointmentTypeWCModel
        End Get
    End Property


    Public ReadOnly Property ID As Integer
        Get
            Return m_AppointmentTypeWCModel.ID
        End Get

    End Property
    Public ReadOnly Property AppointmentTypeID As Integer
        Get
            Return m_AppointmentTypeWCModel.AppointmentTypeID
        End Get
    End Property

    ''' <summary>
    ''' Writes straight into the model and raises no PropertyChanged.
    ''' </summary>
    Public Property ctWICCategoryID As Integer
        Get
            Return m_AppointmentTypeWCModel.ctWICCategoryID
        End Get
        Set(value As Integer)
            m_AppointmentTypeWCModel.ctWICCategoryID = value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(AppointmentTypeWicCategory As Model.AppointmentTypeWicCategory)
        MyBase.New()
        m_AppointmentTypeWCModel = AppointmentTypeWicCategory
    End Sub

End Class

#End Region
