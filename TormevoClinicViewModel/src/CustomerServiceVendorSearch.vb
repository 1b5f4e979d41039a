' Sets up the vendor search for popup use: search criteria are shown, and the add-new and
' open-vendor buttons are hidden. ShowPopup notifies bindings when set, but the two overridden
' visibility properties keep their own backing fields and raise no change notification.
Imports Tormevo.Clinic.Model
Public Class CustomerServiceVendorSearch
    Inherits VendorSearchControl
    Public Event RaisePropertyOfSelectedVendor()

    Public Sub New(HideUnassignedLocalAgencies As Boolean)
        ' The visibility assignments below run after the base constructor, so their values replace
        ' any the base set through these properties.
        MyBase.New(True, Nothing, HideUnassignedLocalAgencies)
        IsSearchCriteriaVisible = True
        IsAddNewVendorCommandVisible = False
        IsOpenVendorIconButtonVisible = False

    End Sub

    Private m_IsSearchCriteriaVisible As Boolean
    Public Overrides Property IsSearchCriteriaVisible As Boolean
        Get
            Return m_IsSearchCriteriaVisible
        End Get
        Set(value As Boolean)
            m_IsSearchCriteriaVisible = value
        End Set
    End Property

    Private m_IsOpenVendorIconButtonVisible As Boolean
    Public Overrides Property IsOpenVendorIconButtonVisible As Boolean
        Get
            Return m_IsOpenVendorIconButtonVisible
        End Get
        Set(value As Boolean)
            m_IsOpenVendorIconButtonVisible = value
        End Set
    End Property

    Private m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
End Class
