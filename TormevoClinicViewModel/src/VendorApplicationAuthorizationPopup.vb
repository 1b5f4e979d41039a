''' <summary>
''' Popup that shows and completes a step of a vendor's application for authorization.
''' </summary>
Public Class VendorApplicationAuthorizationPopup
    Inherits ViewModelBase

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

    ''' <summary>
    ''' Shows the vendor's authorization with its checklist steps; StepText is the authorization status
    ''' the vendor folder shows.
    ''' </summary>
    Public Sub New(ByVal Authorization As Model.VendorAuthorization, ByVal StepText As String, ByVal Vendor As Model.Vendor, ByVal Steps As List(Of Model.VendorAuthorizationStep))
        Me.VendorAuthorization = Authorization
        Me.StepText = StepText
        Me.Vendor = Vendor
        Me.VendorAuthorizationSteps = Steps
    End Sub

    Public Property VendorAuthorization As Model.VendorAuthorization
    Public Property StepText As String
    Public Property Vendor As Model.Vendor
    Public Property VendorAuthorizationSteps As List(Of Model.VendorAuthorizationStep)
End Class
