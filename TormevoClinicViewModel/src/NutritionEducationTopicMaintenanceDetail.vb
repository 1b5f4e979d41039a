' Presents one nutrition education topic for a maintenance screen, passing scalar edits straight
' through to the topic model and raising change notifications for them. The method, category and
' provider lists are taken from the model at construction. They can then be replaced through their
' setters, which also refresh the comma-joined display strings that depend on them. Display-only
' properties such as TopicTypeDisplayValue and IsFamilyTopicDisplayValue are computed on each
' read, so a setter must name them in RaisePropertyChanged for bound views to update.
Imports Tormevo.Model
Imports Tormevo.Model.Lookup
Imports Tormevo.Framework.Logging
Imports Tormevo.Framework.Security
Public Class NutritionEducationTopicMaintenanceDetail
    Inherits ViewModelBase
#Region "Member Variables "
    ''' <summary>
    ''' Every scalar property reads and writes through this model, so it must be set before any of
    ''' them is used.
    ''' </summary>
    Private m_NutritionEducationTopicModel As NutritionEducationTopic
    ''' <summary>
    ''' These empty starting lists are replaced in the constructor by the topic's own collections.
    ''' </summary>
    Private m_Methods As New List(Of NutritionEducationTopicMethod)
    Private m_Categories As New List(Of NutritionEducationTopicCategory)
    Private m_Providers As New List(Of NutritionEducationTopicProvider)
#End Region

#Region " Properties "

    Public Property NutritionEducationTopicModel() As NutritionEducationTopic
        Get
            Return m_NutritionEducationTopicModel
        End Get
        Set(ByVal value As NutritionEducationTopic)
            m_NutritionEducationTopicModel = value
        End Set
    End Property
    Public Property NutritionEducationType() As NutritionEducationType
        Get
            Return m_NutritionEducationTopicModel.Type
        End Get
        Set(ByVal value As NutritionEducationType)
            m_NutritionEducationTopicModel.Type = value
            ' TopicTypeDisplayValue is derived from the type, so it is raised together with it.
            RaisePropertyChanged("NutritionEducationType", "TopicTypeDisplayValue")
        End Set
    End Property
    Public ReadOnly Property TopicTypeDisplayValue() As String
        Get
            ' Falls back to an empty string when no type is set.
            Return If(NutritionEducationType Is Nothing, String.Empty, NutritionEducationType.Name)
        End Get
    End Property


    ''' <summary>
    ''' Joins method names in list order with a comma and a space. For example, methods named Talk
    ''' and Video give "Talk, Video". An empty or Nothing list yields Nothing, not an empty string.
    ''' </summary>
    Public ReadOnly Property MethodDisplayValue() As String
        Get
            Dim result As String = Nothing
            If m_Methods IsNot Nothing _
                AndAlso m_Methods.Count > 0 Then
                For Each l As NutritionEducationTopicMethod In m_Methods
                    If result Is Nothing Then
                        result = l.Method.Name
                    Else
                        result &= ", " & l.Method.Name
                    End If
                Next
            End If
            Return result
        End Get
    End Property
    ''' <summary>
    ''' Uses the same joining rule as MethodDisplayValue, applied to each category's WicCategory
    ''' name.
    ''' </summary>
    Public ReadOnly Property WICCategoryDisplayValue() As String
        Get
            Dim result As String = Nothing
            If m_Categories IsNot Nothing _
                AndAlso m_Categories.Count > 0 Then
                For Each l As NutritionEducationTopicCategory In m_Categories
                    If result Is Nothing Then
                        result = l.WicCategory.Name
                    Else
                        result &= ", " & l.WicCategory.Name
                    End If
                Next
            End If
            Return result
        End Get
    End Property

    Public Property Subject() As String
        Get
            Return m_NutritionEducationTopicModel.Subject
        End Get
        Set(ByVal value As String)
            m_NutritionEducationTopicModel.Subject = value
            RaisePropertyChanged("Subject")
        End Set
    End Property
    Public Property Description() As String
        Get
            Return m_NutritionEducationTopicModel.Description
        End Get
        Set(ByVal value As String)
            m_NutritionEducationTopicModel.Description = value
            RaisePropertyChanged("Description")
        End Set
    End Property
    Public Property IsFamilyTopic() As Boolean
        Get
            Return m_NutritionEducationTopicModel.IsFamilyTopic
        End Get
        Set(ByVal value As Boolean)
            m_NutritionEducationTopicModel.IsFamilyTopic = value
            RaisePropertyChanged("IsFamilyTopic", "IsFamilyTopicDisplayValue")
        End Set
    End Property
    Public Property IsActive() As Boolean
        Get
            Return m_NutritionEducationTopicModel.IsActive
        End Get
        Set(ByVal value As Boolean)
            m_NutritionEducationTopicModel.IsActive = value
            RaisePropertyChanged("IsActive")
        End Set
    End Property
    Public ReadOnly Property IsFamilyTopicDisplayValue() As String
        Get
            ' Maps the model flag to the literal text Yes or No, and is refreshed whenever
            ' IsFamilyTopic is set.
            Return If(m_NutritionEducationTopicModel.IsFamilyTopic = True, "Yes", "No")
        End Get
    End Property


    ''' <summary>
    ''' Adding to or removing from the returned list raises no notification. Only assigning a new
    ''' list refreshes WICCategoryDisplayValue.
    ''' </summary>
    Public Property Categories() As List(Of NutritionEducationTopicCategory)
        Get
            Return m_Categories
        End Get
        Set(ByVal value As List(Of NutritionEducationTopicCategory))
            m_Categories = value
            RaisePropertyChanged("Categories", "WICCategoryDisplayValue")
        End Set
    End Property

    ''' <summary>
    ''' No display string depends on providers, so only Providers itself is raised.
    ''' </summary>
    Public Property Providers() As List(Of NutritionEducationTopicProvider)
        Get
            Return m_Providers
        End Get
        Set(ByVal value As List(Of NutritionEducationTopicProvider))
            m_Providers = value
            RaisePropertyChanged("Providers")
        End Set
    End Property

    Public ReadOnly Property ID() As Integer
        Get
            Return m_NutritionEducationTopicModel.ID
        End Get
    End Property
    ''' <summary>
    ''' Like Categories, only assigning a new list refreshes MethodDisplayValue. In-place changes to
    ''' the list do not.
    ''' </summary>
    Public Property Methods() As List(Of NutritionEducationTopicMethod)
        Get
            Return m_Methods
        End Get
        Set(ByVal value As List(Of NutritionEducationTopicMethod))
            m_Methods = value
            RaisePropertyChanged("Methods", "MethodDisplayValue")
        End Set
    End Property
#End Region

#Region " Constructors "
    ''' <summary>
    ''' Topic must not be Nothing. Its three collections are the lists behind Methods, Providers and
    ''' Categories until a setter replaces them.
    ''' </summary>
    Public Sub New(Topic As NutritionEducationTopic)
        m_NutritionEducationTopicModel = Topic
        m_Methods = m_NutritionEducationTopicModel.NutritionEducationTopicMethods
        m_Providers = m_NutritionEducationTopicModel.NutritionEducationTopicProviders
        m_Categories = m_NutritionEducationTopicModel.NutritionEducationTopicCategories

    End Sub
#End Region

End Class
