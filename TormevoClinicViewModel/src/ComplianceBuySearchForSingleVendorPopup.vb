' Adapts the vendor search control for use as a popup. The constructor passes True and Nothing to
' the base together with the local-agency flag, then shows the search criteria and hides the
' add-new-vendor and open-vendor controls. Only ShowPopup raises a change notification when set.
Imports Tormevo.Framework
Imports Tormevo.Model

Public Class ComplianceBuySearchForSingleVendorPopup : Inherits VendorSearchControl

    Private m_IsSearchCriteriaVisible As Boolean
    Private m_IsOpenVendorIconButtonVisible As Boolean

    Private m_ShowPopup As Boolean

    Sub New(HideUnassignedLocalAgencies As Boolean)

        MyBase.New(True, Nothing, HideUnassignedLocalAgencies)


        IsSearchCriteriaVisible = True
        IsAddNewVendorCommandVisible = False
        IsOpenVendorIconButtonVisible = False

    End Sub

    ''' <summary>
    ''' Overrides the base property with a plain backing field, so setting it raises no
    ''' PropertyChanged.
    ''' </summary>
    Public Overrides Property IsSearchCriteriaVisible As Boolean
        Get
            Return m_IsSearchCriteriaVisible
        End Get
        Set(value As Boolean)
            m_IsSearchCriteriaVisible = value
        End Set
    End Property

    Public Overrides Property IsOpenVendorIconButtonVisible As Boolean
        Get
            Return m_IsOpenVendorIconButtonVisible
        End Get
        Set(value As Boolean)
            m_IsOpenVendorIconButtonVisible = value

        End Set
    End Property

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public Event RaisePropertyOfSelectedVendor()

End Class
