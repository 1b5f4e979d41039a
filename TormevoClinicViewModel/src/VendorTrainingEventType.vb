' Wraps a Model.VendorTrainingEventType so a view can edit it. Every property reads from and
' writes to the wrapped model instance and keeps no value of its own. Most setters raise
' PropertyChanged under the property's own name. ID, DisplayOrder, ClinicID, IsSystemDefined,
' IsNutritionEducationSubType and the model property itself change values without any
' notification. The constructors choose the wrapped instance, either a new model or one supplied
' by the caller, and VendorTrainingEventTypeModel can swap it later.
Imports Tormevo.Framework
Imports Tormevo.Model
Imports Tormevo.Model.Lookup
Imports Tormevo.Services.Framework

Public Class VendorTrainingEventType
   Inherits ViewModelBase

#Region "Public Properties"

   ''' <summary>
   ''' Starts with a new model so every pass-through property has an instance to read and write
   ''' before any assignment replaces it.
   ''' </summary>
   Private m_VendorTrainingEventType As Model.VendorTrainingEventType = New Model.VendorTrainingEventType
   Public Property VendorTrainingEventTypeModel() As Model.VendorTrainingEventType
      Get
         Return m_VendorTrainingEventType
      End Get
      Set(ByVal value As Model.VendorTrainingEventType)
         ' Swapping the model raises no notification, so bound views keep showing the previous
         ' instance's values until each property is notified some other way.
         m_VendorTrainingEventType = value
      End Set
   End Property

   ''' <summary>
   ''' Plain pass-through with no PropertyChanged, so views bound to ID, DisplayOrder or ClinicID do
   ''' not refresh when these are set.
   ''' </summary>
   Public Property ID() As Integer
      Get
         Return m_VendorTrainingEventType.ID
      End Get
      Set(ByVal value As Integer)
         m_VendorTrainingEventType.ID = value
      End Set
   End Property

   Public Property DisplayOrder() As Integer
      Get
         Return m_VendorTrainingEventType.DisplayOrder
      End Get
      Set(ByVal value As Integer)
         m_VendorTrainingEventType.DisplayOrder = value
      End Set
   End Property

   Public Property ClinicID() As Integer
      Get
         Return m_VendorTrainingEventType.ClinicID
      End Get
      Set(ByVal value As Integer)
         m_VendorTrainingEventType.ClinicID = value
      End Set
   End Property

   Public Property IncreamentalDuration() As Integer
      Get
         Return m_VendorTrainingEventType.IncreamentalDuration
      End Get
      Set(ByVal value As Integer)
         m_VendorTrainingEventType.IncreamentalDuration = value
         ' The notification uses the property name exactly as spelled here, so bindings must use
         ' the same spelling to refresh.
         RaisePropertyChanged("IncreamentalDuration")
      End Set
   End Property

   Public Property DefaultTime() As Integer
      Get
         Return m_VendorTrainingEventType.DefaultTime
      End Get
      Set(ByVal value As Integer)
         m_VendorTrainingEventType.DefaultTime = value
         RaisePropertyChanged("DefaultTime")
      End Set
   End Property

   ''' <summary>
   ''' Stored in the model's MinimumTime, but the change notice carries the view model name
   ''' MinDuration, which is the name bindings must use.
   ''' </summary>
   Public Property MinDuration() As Integer
      Get
         Return m_VendorTrainingEventType.MinimumTime
      End Get
      Set(ByVal value As Integer)
         m_VendorTrainingEventType.MinimumTime = value
         RaisePropertyChanged("MinDuration")
      End Set
   End Property

   ''' <summary>
   ''' Maps to MaximumTime in the model; nothing here keeps it at or above MinDuration.
   ''' </summary>
   Public Property MaxDuration() As Integer
      Get
         Return m_VendorTrainingEventType.MaximumTime
      End Get
      Set(ByVal value As Integer)
         m_VendorTrainingEventType.MaximumTime = value
         RaisePropertyChanged("MaxDuration")
      End Set
   End Property

   ''' <summary>
   ''' Nothing is passed straight to the model, so an unset provider start time stays unset instead
   ''' of becoming zero.
   ''' </summary>
   Public Property ProviderStartTime() As Nullable(Of Integer)
      Get
         Return m_VendorTrainingEventType.ProviderStartTime
      End Get
      Set(value As Nullable(Of Integer))
         m_VendorTrainingEventType.ProviderStartTime = value
         RaisePropertyChanged("ProviderStartTime")
      End Set
   End Property

   ''' <summary>
   ''' Like ProviderStartTime, this keeps Nothing as Nothing in the model and notifies under its own
   ''' name.
   ''' </summary>
   Public Property ProviderEndTime() As Nullable(Of Integer)
      Get
         Return m_VendorTrainingEventType.ProviderEndTime
      End Get
      Set(value As Nullable(Of Integer))
         m_VendorTrainingEventType.ProviderEndTime = value
         RaisePropertyChanged("ProviderEndTime")
      End Set
   End Property

   Public Property Name() As String
      Get
         Return m_VendorTrainingEventType.Name
      End Get
      Set(ByVal value As String)
         m_VendorTrainingEventType.Name = value
         RaisePropertyChanged("Name")
      End Set
   End Property

   Public Property IsEnabled() As Boolean
      Get
         Return m_VendorTrainingEventType.IsEnabled
      End Get
      Set(ByVal value As Boolean)
         m_VendorTrainingEventType.IsEnabled = value
         RaisePropertyChanged("IsEnabled")
      End Set
   End Property

   Public Property IsAvailableOpenAccess() As Boolean
      Get
         Return m_VendorTrainingEventType.IsAvailableOpenAccess
      End Get
      Set(ByVal value As Boolean)
         m_VendorTrainingEventType.IsAvailableOpenAccess = value
         RaisePropertyChanged("IsAvailableOpenAccess")
      End Set
   End Property

   Public Property IsAvailableOnline() As Boolean
      Get
         Return m_VendorTrainingEventType.IsAvailableOnline
      End Get
      Set(ByVal value As Boolean)
         m_VendorTrainingEventType.IsAvailableOnline = value
         RaisePropertyChanged("IsAvailableOnline")
      End Set
   End Property

   Public Property IsOverbookingAllowed() As Boolean
      Get
         Return m_VendorTrainingEventType.IsOverbookingAllowed
      End Get
      Set(ByVal value As Boolean)
         m_VendorTrainingEventType.IsOverbookingAllowed = value
         RaisePropertyChanged("IsOverbookingAllowed")
      End Set
   End Property

   Public Property IsNonWic() As Boolean
      Get
         Return m_VendorTrainingEventType.IsNonWic
      End Get
      Set(ByVal value As Boolean)
         m_VendorTrainingEventType.IsNonWic = value
         RaisePropertyChanged("IsNonWic")
      End Set
   End Property

   ''' <summary>
   ''' Set without notification, as is IsNutritionEducationSubType below, so a view does not see
   ''' these changes on its own.
   ''' </summary>
   Public Property IsSystemDefined() As Boolean
      Get
         Return m_VendorTrainingEventType.IsSystemDefined
      End Get
      Set(ByVal value As Boolean)
         m_VendorTrainingEventType.IsSystemDefined = value
      End Set
   End Property

   Public Property IsNutritionEducationSubType() As Boolean
      Get
         Return m_VendorTrainingEventType.IsNutritionEducationSubType
      End Get
      Set(ByVal value As Boolean)
         m_VendorTrainingEventType.IsNutritionEducationSubType = value
      End Set
   End Property

#End Region

   Public Sub New()
      m_VendorTrainingEventType = New Model.VendorTrainingEventType
   End Sub

   ''' <summary>
   ''' The supplied model becomes the wrapped instance that every property reads and writes.
   ''' </summary>
   Public Sub New(VendorTrainingEventType As Model.VendorTrainingEventType)
      m_VendorTrainingEventType = VendorTrainingEventType
      RaisePropertyChanged("VendorTrainingEventTypeWicCategories")
   End Sub


End Class
