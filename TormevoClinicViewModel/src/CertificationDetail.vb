' Wraps a model certification detail record for data binding, passing dates, flags and IDs
' straight through to the wrapped model and raising change notifications for each edit. The
' formatted date strings are derived from the model dates, so the date setters also notify them.
' The category and priority level objects are looked up by ID on first read and cached. Setting an
' ID drops a cached object whose ID no longer matches, and setting an object writes its ID back.
' Replacing the whole model clears both caches, so the next read looks them up again.
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Model

Public Class CertificationDetail
    Inherits ViewModelBase
    Private m_CertificationDetail As Tormevo.Model.CertificationDetail
    Private m_WICCategory As Lookup.WicCategory
    Private m_PriorityLevel As PriorityLevel

#Region "New"
    Public Sub New()
        ' A fresh model is created so that the pass-through getters have something to read before
        ' any model is assigned.
        m_CertificationDetail = New Model.CertificationDetail()
    End Sub
    Public Sub New(ByVal CertificationDetailModel As Tormevo.Model.CertificationDetail)
        m_CertificationDetail = CertificationDetailModel
    End Sub
#End Region
#Region "Properties"
    Public Property CertificationDetailModel() As Tormevo.Model.CertificationDetail
        Get
            Return m_CertificationDetail
        End Get
        Set(ByVal value As Tormevo.Model.CertificationDetail)
            m_CertificationDetail = value
            ' The cached objects match the old model's IDs, so they are dropped and looked up
            ' again from the new model's IDs.
            m_WICCategory = Nothing
            m_PriorityLevel = Nothing
            RaisePropertyChanged()
        End Set
    End Property
    Public Property StartDate As DateTime
        Get
            Return m_CertificationDetail.StartDate
        End Get
        Set(value As DateTime)
            m_CertificationDetail.StartDate = value
            ' The display string is computed from StartDate, so bound views need both
            ' notifications.
            RaisePropertyChanged("StartDate", "StartDateDisplayValue")
        End Set
    End Property
    Public Property EndDate As DateTime
        Get
            Return m_CertificationDetail.EndDate
        End Get
        Set(value As DateTime)
            m_CertificationDetail.EndDate = value
            RaisePropertyChanged("EndDate", "EndDateDisplayValue")
        End Set
    End Property
    Public ReadOnly Property StartDateDisplayValue As String
        Get
            Return m_CertificationDetail.StartDate.ToShortDateString
        End Get
    End Property
    Public ReadOnly Property EndDateDisplayValue As String
        Get
            Return m_CertificationDetail.EndDate.ToShortDateString
        End Get
    End Property

    Public Property WICCategoryID As Integer
        Get
            Return m_CertificationDetail.WICCategoryID
        End Get
        Set(value As Integer)
            m_CertificationDetail.WICCategoryID = value
            ' For example, if the cached category has ID 3 and the value is 5, the cache is
            ' cleared and the next read loads ID 5. If the value is 3 again, the cache is kept and
            ' only WICCategoryID is raised.
            If m_WICCategory IsNot Nothing AndAlso m_WICCategory.ID <> value Then
                m_WICCategory = Nothing
                RaisePropertyChanged("WICCategory")
            End If
            RaisePropertyChanged("WICCategoryID")
        End Set
    End Property

    Public Property WICCategory As Lookup.WicCategory
        Get
            If m_WICCategory Is Nothing Then
                ' Single throws if no configured category, or more than one, has the current ID.
                m_WICCategory = (From _C In ConfigurationVM.WicCategories Where _C.ID = WICCategoryID).Single
            End If
            Return m_WICCategory
        End Get
        Set(value As Lookup.WicCategory)
            m_WICCategory = value
            ' Assigning Nothing clears the cache but leaves the ID as it was, so the next read
            ' reloads the object for that ID.
            If value IsNot Nothing Then WICCategoryID = m_WICCategory.ID
            RaisePropertyChanged("WICCategory")
        End Set
    End Property

    Public Property IsHighRisk As Boolean
        Get
            Return m_CertificationDetail.IsHighRisk
        End Get
        Set(value As Boolean)
            m_CertificationDetail.IsHighRisk = value
            RaisePropertyChanged("IsHighRisk")
        End Set
    End Property

    Public Property PriorityLevelID As Integer
        Get
            Return m_CertificationDetail.PriorityLevelID
        End Get
        Set(value As Integer)
            m_CertificationDetail.PriorityLevelID = value
            If m_PriorityLevel IsNot Nothing AndAlso m_PriorityLevel.ID <> value Then
                m_PriorityLevel = Nothing
                RaisePropertyChanged("PriorityLevel")
            End If
            RaisePropertyChanged("PriorityLevelID")
        End Set
    End Property

    Public Property PriorityLevel As PriorityLevel
        Get
            If m_PriorityLevel Is Nothing Then
                ' Each match is wrapped in a new PriorityLevel object. As with the category,
                ' Single throws when the ID matches no entry or several.
                m_PriorityLevel = (From _P In Tormevo.Model.Configuration.Current.PriorityLevels Where _P.ID = PriorityLevelID Select New PriorityLevel(_P)).Single
            End If
            Return m_PriorityLevel
        End Get
        Set(value As PriorityLevel)
            m_PriorityLevel = value
            If value IsNot Nothing Then PriorityLevelID = value.ID
            RaisePropertyChanged("PriorityLevel")
        End Set
    End Property
    Public Property IsExtended As Boolean
        Get
            Return m_CertificationDetail.IsExtended
        End Get
        Set(value As Boolean)
            m_CertificationDetail.IsExtended = value
            RaisePropertyChanged("IsExtended")
        End Set
    End Property
#End Region
End Class
