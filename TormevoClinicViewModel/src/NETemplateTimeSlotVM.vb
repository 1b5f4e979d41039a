' Wraps a nutrition education class template time slot model so a view can bind to it. Most
' properties read and write the wrapped model directly. Their setters call RaisePropertyChanged
' and also name the display property that depends on them, so bound text refreshes together with
' the raw value. The constructor must receive a non-null model because it reads the model at once.
' It also caches the overbooking count and the asset and special-need lists in fields. Equals
' identifies a slot by its model ID, and two unsaved slots by their times and topic, so collection
' lookups work before anything is saved.
Imports Tormevo.Model

''' <summary>
''' View Model to Nutrition Education Class Template Time Slot Model
''' </summary>
Public Class NETemplateTimeSlotVM
    Inherits ViewModelBase


#Region "Constructors"

    ''' <summary>
    ''' Create a value for Maximum Capacity
    ''' </summary>
    Public Sub New(ByVal TimeSlot As NutritionEducationClassTemplateTimeSlot)
        ' The model becomes the single backing store for nearly every property below, so it must
        ' be set before anything else here reads it.
        m_NutritionEducationClassTemplateTimeSlotModel = TimeSlot
        ' Only a positive MaximumCapacity is copied. A model value of 0 or -5 leaves the
        ' overbooking count at the Integer default of 0.
        If (m_NutritionEducationClassTemplateTimeSlotModel.MaximumCapacity > 0) Then
            m_NumberOfOverbookingSlots = m_NutritionEducationClassTemplateTimeSlotModel.MaximumCapacity
        End If
        ' The initializer's empty lists are replaced by the collections the model already holds.
        ' From here on, Assets and SpecialNeeds return those collection objects.
        m_Assets = m_NutritionEducationClassTemplateTimeSlotModel.NutritionEducationClassTemplateTimeSlotAssets
        m_SpecialNeeds = m_NutritionEducationClassTemplateTimeSlotModel.NutritionEducationClassTemplateTimeSlotSpecialNeeds
    End Sub

#End Region

#Region " Members "

    ''' <summary>
    ''' The wrapped model. Every model-backed property dereferences it without a null check.
    ''' </summary>
    Private m_NutritionEducationClassTemplateTimeSlotModel As NutritionEducationClassTemplateTimeSlot
    ''' <summary>
    ''' Kept separately so the getter returns what was last assigned here, even when that was
    ''' Nothing and the model kept an older template.
    ''' </summary>
    Private m_NutritionEducationClassTemplate As NutritionEducationClassTemplate
    Private m_Assets As New List(Of NutritionEducationClassTemplateTimeSlotAsset)
    Private m_SpecialNeeds As New List(Of NutritionEducationClassTemplateTimeSlotSpecialNeed)
    ''' <summary>
    ''' Mirrors the model's MaximumCapacity, except that non-positive model values start as 0.
    ''' </summary>
    Private m_NumberOfOverbookingSlots As Integer

#End Region

#Region " Properties "

    Public Property NutritionEducationClassTemplateTimeSlotModel() As NutritionEducationClassTemplateTimeSlot
        Get
            Return m_NutritionEducationClassTemplateTimeSlotModel
        End Get
        Set(ByVal value As NutritionEducationClassTemplateTimeSlot)
            m_NutritionEducationClassTemplateTimeSlotModel = value
        End Set
    End Property

    ''' <summary>
    ''' Returns an empty string when there is no start time, so the view shows a blank cell instead
    ''' of midnight.
    ''' </summary>
    Public ReadOnly Property StartTimeDisplayValue() As String
        Get
            If StartTime.HasValue AndAlso StartTime.Value.Ticks > 0 Then
                ' A default DateTime is midnight of the first day. Adding the span turns a time of
                ' day into a DateTime that can be formatted. For example, 13:30 becomes a time
                ' that ToShortTimeString renders in the current culture, such as "1:30 PM".
                Dim timeZero As DateTime = New DateTime
                timeZero = timeZero.Add(StartTime.Value)
                Return timeZero.ToShortTimeString()
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public ReadOnly Property EndTimeDisplayValue() As String
        Get
            If EndTime.HasValue AndAlso EndTime.Value.Ticks > 0 Then
                Dim timeZero As DateTime = New DateTime
                timeZero = timeZero.Add(EndTime.Value)
                Return timeZero.ToShortTimeString()
            Else
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gives a fixed Yes/No text for the high-risk flag. The setter of CanHandleHighRisk raises a
    ''' notification for this name.
    ''' </summary>
    Public ReadOnly Property HighRiskDisplayValue As String
        Get
            If CanHandleHighRisk Then
                Return "Yes"
            Else
                Return "No"
            End If
        End Get
    End Property


    ''' <summary>
    ''' A zero model time is read as "not set", so a slot starting exactly at midnight also reads
    ''' back as Nothing.
    ''' </summary>
    Public Property StartTime As TimeSpan?
        Get
            If m_NutritionEducationClassTemplateTimeSlotModel.StartTime.Ticks > 0 Then
                Return New Nullable(Of TimeSpan)(m_NutritionEducationClassTemplateTimeSlotModel.StartTime)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As TimeSpan?)
            If value.HasValue Then
                m_NutritionEducationClassTemplateTimeSlotModel.StartTime = value.Value
            Else
                ' The model field is tested by its Ticks, so assigning Nothing stores a zero span.
                ' The getter then reports that as no value, which keeps clearing and reading
                ' consistent.
                m_NutritionEducationClassTemplateTimeSlotModel.StartTime = Nothing
            End If
            RaisePropertyChanged("StartTime", "StartTimeDisplayValue")
        End Set

    End Property

    Public Property EndTime As TimeSpan?
        Get
            If m_NutritionEducationClassTemplateTimeSlotModel.EndTime.Ticks > 0 Then
                Return New Nullable(Of TimeSpan)(m_NutritionEducationClassTemplateTimeSlotModel.EndTime)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As TimeSpan?)
            If value.HasValue Then
                m_NutritionEducationClassTemplateTimeSlotModel.EndTime = value.Value
            Else
                m_NutritionEducationClassTemplateTimeSlotModel.EndTime = Nothing
            End If
            RaisePropertyChanged("EndTime", "EndTimeDisplayValue")
        End Set
    End Property

    ''' <summary>
    ''' Passes the nullable value straight through to the model and raises no change notification.
    ''' </summary>
    Public Property DayOfWeek() As Nullable(Of Integer)
        Get
            Return m_NutritionEducationClassTemplateTimeSlotModel.DayOfWeek
        End Get
        Set(ByVal value As Nullable(Of Integer))
            m_NutritionEducationClassTemplateTimeSlotModel.DayOfWeek = value
        End Set
    End Property

    Public Property Capacity() As Integer
        Get
            Return m_NutritionEducationClassTemplateTimeSlotModel.Capacity
        End Get
        Set(ByVal value As Integer)
            m_NutritionEducationClassTemplateTimeSlotModel.Capacity = value
            RaisePropertyChanged("Capacity")
        End Set
    End Property

    Public Property NumberOfOpenAccessSlots() As Integer
        Get
            Return m_NutritionEducationClassTemplateTimeSlotModel.OpenAccessSlots
        End Get
        Set(ByVal value As Integer)
            m_NutritionEducationClassTemplateTimeSlotModel.OpenAccessSlots = value
            RaisePropertyChanged("NumberOfOpenAccessSlots")
        End Set
    End Property

    ''' <summary>
    ''' Writes through to the model's MaximumCapacity. For example, setting 3 stores 3 in both the
    ''' field and the model, so a later save carries it.
    ''' </summary>
    Public Property NumberOfOverBookingSlots() As Integer
        Get
            Return m_NumberOfOverbookingSlots
        End Get
        Set(ByVal value As Integer)
            m_NumberOfOverbookingSlots = value
            m_NutritionEducationClassTemplateTimeSlotModel.MaximumCapacity = m_NumberOfOverbookingSlots
            RaisePropertyChanged("NumberOfOverBookingSlots")
        End Set
    End Property

    Public Property Assets As List(Of NutritionEducationClassTemplateTimeSlotAsset)
        Get
            Return m_Assets
        End Get
        Set(ByVal value As List(Of NutritionEducationClassTemplateTimeSlotAsset))
            ' Only the reference held here is swapped. The model property that was read in the
            ' constructor is not reassigned by this setter.
            m_Assets = value
            RaisePropertyChanged("Assets", "NutritionEducationClassTypesDisplayValue")
        End Set
    End Property

    Public Property SpecialNeeds As List(Of NutritionEducationClassTemplateTimeSlotSpecialNeed)
        Get
            Return m_SpecialNeeds
        End Get
        Set(ByVal value As List(Of NutritionEducationClassTemplateTimeSlotSpecialNeed))
            m_SpecialNeeds = value
            RaisePropertyChanged("SpecialNeeds")
        End Set
    End Property

    Public Property NutritionEducationClassTemplate As NutritionEducationClassTemplate
        Get
            Return m_NutritionEducationClassTemplate
        End Get
        Set(ByVal value As NutritionEducationClassTemplate)
            ' Assigning Nothing clears only this field. The model keeps whatever template it
            ' already had, because only non-null values are pushed down.
            m_NutritionEducationClassTemplate = value

            If m_NutritionEducationClassTemplate IsNot Nothing Then
                Me.m_NutritionEducationClassTemplateTimeSlotModel.NutritionEducationClassTemplate = m_NutritionEducationClassTemplate
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the same model property as SelectedEducationTopic. Only this setter also
    ''' notifies NutritionEducationTopicName.
    ''' </summary>
    Public Property NutritionEducationTopic() As NutritionEducationTopic
        Get
            Return m_NutritionEducationClassTemplateTimeSlotModel.NutritionEducationTopic
        End Get
        Set(ByVal value As NutritionEducationTopic)
            m_NutritionEducationClassTemplateTimeSlotModel.NutritionEducationTopic = value
            RaisePropertyChanged("NutritionEducationTopic", "NutritionEducationTopicName")
        End Set
    End Property

    Public ReadOnly Property NutritionEducationTopicName() As String
        Get
            ' Shows the topic's Subject, or an empty string when no topic is set, so bindings
            ' never receive Nothing.
            Return If(NutritionEducationTopic IsNot Nothing, NutritionEducationTopic.Subject, String.Empty)
        End Get
    End Property

    Public Property SelectedWICStaff As Model.WICStaff
        Get
            Return m_NutritionEducationClassTemplateTimeSlotModel.WICStaff
        End Get
        Set(ByVal value As Model.WICStaff)
            m_NutritionEducationClassTemplateTimeSlotModel.WICStaff = value
            RaisePropertyChanged("SelectedWICStaff", "SelectedWICStaffName")
        End Set
    End Property

    Public ReadOnly Property SelectedWICStaffName() As String
        Get
            ' Same pattern for staff: the staff name, or empty when no staff member is selected.
            Return If(SelectedWICStaff IsNot Nothing, SelectedWICStaff.Name, String.Empty)
        End Get
    End Property

    Public Property LanguageSpoken() As Model.Lookup.LanguageSpoken
        Get
            Return m_NutritionEducationClassTemplateTimeSlotModel.LanguageSpoken
        End Get
        Set(ByVal value As Model.Lookup.LanguageSpoken)
            m_NutritionEducationClassTemplateTimeSlotModel.LanguageSpoken = value
            RaisePropertyChanged("LanguageSpoken", "LanguageSpokenName")
        End Set
    End Property

    Public ReadOnly Property LanguageSpokenName() As String
        Get
            ' Same pattern for the language: its Name, or empty when none is chosen.
            Return If(LanguageSpoken IsNot Nothing, LanguageSpoken.Name, String.Empty)
        End Get
    End Property

    Public Property CanHandleHighRisk() As Boolean
        Get
            Return m_NutritionEducationClassTemplateTimeSlotModel.CanHandleHighRisk
        End Get
        Set(ByVal value As Boolean)
            m_NutritionEducationClassTemplateTimeSlotModel.CanHandleHighRisk = value
            RaisePropertyChanged("CanHandleHighRisk", "HighRiskDisplayValue")
        End Set
    End Property

    ''' <summary>
    ''' Writes to the model without raising a notification, so bound views are not told about
    ''' changes made in code.
    ''' </summary>
    Public Property CanBeBookedOnline() As Boolean
        Get
            Return m_NutritionEducationClassTemplateTimeSlotModel.CanBeBookedOnline
        End Get
        Set(ByVal value As Boolean)
            m_NutritionEducationClassTemplateTimeSlotModel.CanBeBookedOnline = value
        End Set
    End Property

    ''' <summary>
    ''' This is a second accessor for the model's topic. It does not raise any notification, and it
    ''' leaves TopicID untouched.
    ''' </summary>
    Public Property SelectedEducationTopic() As Tormevo.Model.NutritionEducationTopic
        Get
            Return m_NutritionEducationClassTemplateTimeSlotModel.NutritionEducationTopic
        End Get
        Set(ByVal value As Tormevo.Model.NutritionEducationTopic)
            m_NutritionEducationClassTemplateTimeSlotModel.NutritionEducationTopic = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the model's TopicID field directly. Setting a topic object through the properties
    ''' above does not change this value.
    ''' </summary>
    Public Property TopicID As Integer
        Get
            Return m_NutritionEducationClassTemplateTimeSlotModel.TopicID
        End Get
        Set(value As Integer)
            m_NutritionEducationClassTemplateTimeSlotModel.TopicID = value
        End Set
    End Property

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' TypeOf also accepts subclasses of this view model. Nothing and any other type are never
        ' equal.
        If obj Is Nothing OrElse Not TypeOf (obj) Is NETemplateTimeSlotVM Then
            Return False
        End If

        Dim other As NETemplateTimeSlotVM = DirectCast(obj, NETemplateTimeSlotVM)

        ' Unsaved slots (both IDs 0) match on start time, end time and topic ID. Two slots with no
        ' topic set match on the times alone. If only one ID is 0, the ID
        ' comparison below returns False.
        If Me.NutritionEducationClassTemplateTimeSlotModel.ID = 0 AndAlso other.NutritionEducationClassTemplateTimeSlotModel.ID = 0 Then
            ' Start and end times are compared as stored model spans, so two unset times (both
            ' zero) count as equal. Topics are matched by the ID of the topic object, not by the
            ' TopicID property.
            If Me.NutritionEducationClassTemplateTimeSlotModel.StartTime = other.NutritionEducationClassTemplateTimeSlotModel.StartTime AndAlso
                Me.NutritionEducationClassTemplateTimeSlotModel.EndTime = other.NutritionEducationClassTemplateTimeSlotModel.EndTime AndAlso
                ((Me.NutritionEducationClassTemplateTimeSlotModel.NutritionEducationTopic Is Nothing AndAlso other.NutritionEducationClassTemplateTimeSlotModel.NutritionEducationTopic Is Nothing) OrElse
                 (Me.NutritionEducationClassTemplateTimeSlotModel.NutritionEducationTopic IsNot Nothing AndAlso other.NutritionEducationClassTemplateTimeSlotModel.NutritionEducationTopic IsNot Nothing AndAlso
                  Me.NutritionEducationClassTemplateTimeSlotModel.NutritionEducationTopic.ID = other.NutritionEducationClassTemplateTimeSlotModel.NutritionEducationTopic.ID)) Then
                Return True
            Else
                Return False
            End If
        Else
            ' For saved slots only the model IDs matter. For example, ID 12 against ID 12 is equal
            ' even if the times differ, and ID 12 against ID 0 is never equal.
            Return Me.NutritionEducationClassTemplateTimeSlotModel.ID = other.NutritionEducationClassTemplateTimeSlotModel.ID
        End If
    End Function

#End Region
    
End Class
