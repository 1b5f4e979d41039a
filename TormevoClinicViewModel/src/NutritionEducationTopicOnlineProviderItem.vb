' Wraps a nutrition education provider model for binding. Each property reads from and writes to
' the wrapped model directly and raises a change notification, so the item keeps no copy of its
' own. Edits made through an item are therefore already in the model that the maintenance screen
' saves.
Imports Model = Tormevo.Model
Public Class NutritionEducationTopicOnlineProviderItem
    Inherits ViewModelBase
    ''' <summary>
    ''' The constructor stores this without checking it, so with a null model every property access
    ''' throws a NullReferenceException.
    ''' </summary>
    Private m_NutritionalEducationProviderModel As Model.NutritionalEducationProvider

    Public Property Name() As String
        Get
            Return m_NutritionalEducationProviderModel.Name
        End Get
        Set(ByVal value As String)
            m_NutritionalEducationProviderModel.Name = value
            RaisePropertyChanged("Name")
        End Set
    End Property

    Public Property Description() As String
        Get
            Return m_NutritionalEducationProviderModel.Description
        End Get
        Set(ByVal value As String)
            m_NutritionalEducationProviderModel.Description = value
            RaisePropertyChanged("Description")
        End Set
    End Property

    Public Property WebsiteURL() As String
        Get
            Return m_NutritionalEducationProviderModel.WebsiteURL
        End Get
        Set(ByVal value As String)
            m_NutritionalEducationProviderModel.WebsiteURL = value
            RaisePropertyChanged("WebsiteURL")
        End Set
    End Property

    Public Property IsIntegrated() As Boolean
        Get
            Return m_NutritionalEducationProviderModel.IsIntegrated
        End Get
        Set(ByVal value As Boolean)
            m_NutritionalEducationProviderModel.IsIntegrated = value
            RaisePropertyChanged("IsIntegrated")
        End Set
    End Property

    Public Property IsActive() As Boolean
        Get
            Return m_NutritionalEducationProviderModel.IsActive
        End Get
        Set(ByVal value As Boolean)
            m_NutritionalEducationProviderModel.IsActive = value
            RaisePropertyChanged("IsActive")
        End Set
    End Property

    Public Property NutritionalEducationProviderModel() As Model.NutritionalEducationProvider
        Get
            Return m_NutritionalEducationProviderModel
        End Get
        Set(ByVal value As Model.NutritionalEducationProvider)
            ' Replacing the model raises no notifications, so bound views keep showing the old
            ' values until something else raises them.
            m_NutritionalEducationProviderModel = value
        End Set
    End Property

    Public Sub New(ByVal Provider As Model.NutritionalEducationProvider)
        m_NutritionalEducationProviderModel = Provider

    End Sub

End Class
