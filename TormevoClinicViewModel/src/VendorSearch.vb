' Backs the vendor search page. On construction it sets the page's help link and creates an
' embedded VendorSearchControl, passing False, itself as owner, and Nothing. The control carries
' the filters and the search command. When the page loads and the view model is not yet valid, it
' resets state and runs an initial search through that control.
Imports Tormevo.Clinic.ViewModel.Security
Imports Tormevo.Clinic.Model.Security
Imports System.Xml.Serialization
Public Class VendorSearch
    Inherits ViewModelBase
    Implements INotShowVendorHeader

    Public Sub New()
        Me.HelpLink = Help.Vendor_Search
        m_VendorSearchControl = New VendorSearchControl(False, Me, Nothing)
    End Sub

    Private m_VendorSearchControl As VendorSearchControl
    Public Property VendorSearchControl() As VendorSearchControl
        Get
            Return m_VendorSearchControl
        End Get
        Set(ByVal value As VendorSearchControl)
            m_VendorSearchControl = value
        End Set
    End Property


    ''' <summary>
    ''' The getter returns False unconditionally. The setter ignores the incoming value and stores
    ''' False, but still raises the change notification so bindings re-read the property.
    ''' </summary>
    Public Overrides Property PageIsReadOnly() As Boolean
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
            m_PageIsReadOnly = False
            Me.RaisePropertyChanged("PageIsReadOnly")
        End Set
    End Property

    Public Sub Page_Load() Handles MyBase.PageLoaded

        ' An already valid view model skips the reload. Otherwise the validation errors and the
        ' phone filter are cleared before the search runs, so the search does not use a stale
        ' phone value.
        If IsValid Then
            Exit Sub
        Else
            ClearAllValidationErrors()
            m_VendorSearchControl.VendorPhone = Nothing

            m_VendorSearchControl.SearchCommand.Execute(Nothing)

        End If
    End Sub

End Class
