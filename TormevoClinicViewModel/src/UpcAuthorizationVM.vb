' Wraps one UpcAuthorization model object so a screen can bind to it read-only. Every property
' reads straight from the wrapped model, and nothing here changes it. The constructor refuses
' Nothing, so the getters can reach the model without null checks. Status is the only property
' that turns model data into display text.
Imports Tormevo.Model

''' <summary>
''' This ViewModel is used for the UPC's Approve/Disapprove Screen.
''' </summary>
Public Class UpcAuthorizationVM
    Inherits ViewModelBase
#Region "Declarations"
    ''' <summary>
    ''' Assigned only in the constructor and never reassigned, so it is non-null for the object's
    ''' whole lifetime.
    ''' </summary>
    Private m_UpcAuthorizationModel As Model.UpcAuthorization
#End Region
#Region "Properties"
    Public ReadOnly Property Status As String
        Get
            ' There are just two outcomes: "Denied" when IsDenied is true, and "Approved" in every
            ' other case, including an authorization that has not been decided yet.
            Return If(UpcAuthorizationModel.IsDenied,
                      "Denied", "Approved")
        End Get
    End Property
    Public ReadOnly Property UpcAuthorizationModel() As Model.UpcAuthorization
        Get
            Return m_UpcAuthorizationModel
        End Get
    End Property
    Public ReadOnly Property ID() As Integer
        Get
            Return m_UpcAuthorizationModel.ID
        End Get
    End Property
    Public ReadOnly Property UpcModel() As Model.UPC
        Get
            Return m_UpcAuthorizationModel.Upc
        End Get
    End Property
    Public ReadOnly Property StartDate As DateTime
        Get
            Return m_UpcAuthorizationModel.StartDate
        End Get
    End Property
    Public ReadOnly Property EndDate As DateTime?
        Get
            ' Passed through unchanged, so a missing end date reaches the view as Nothing rather
            ' than a default date.
            Return m_UpcAuthorizationModel.EndDate
        End Get
    End Property
    ''' <summary>Property mapped for convenience</summary>
    Public ReadOnly Property LastModifiedByUserName() As String
        Get
            Return m_UpcAuthorizationModel.LastModifiedBy
        End Get
    End Property
    Public ReadOnly Property LastModifiedDate() As Date?
        Get
            Return m_UpcAuthorizationModel.LastModifiedDate
        End Get
    End Property
    ''' <summary>Property mapped for convenience</summary>
    Public ReadOnly Property CreatedByUserName() As String
        Get
            Return m_UpcAuthorizationModel.CreatedBy
        End Get
    End Property
    Public ReadOnly Property CreatedDate() As Date?
        Get
            Return m_UpcAuthorizationModel.CreatedDate
        End Get
    End Property
#End Region
#Region "Construction"
    ''' <summary>
    ''' Constructor to use for creating this VM around a specified UpcAuthorization Model object.
    ''' </summary>
    ''' <param name="upcAuthorizationObj"></param>
    Public Sub New(upcAuthorizationObj As UpcAuthorization)
        ' Failing here, at construction, keeps later property reads from throwing a
        ' NullReferenceException instead.
        If upcAuthorizationObj Is Nothing Then Throw New ArgumentNullException("upcAuthorizationObj")
        m_UpcAuthorizationModel = upcAuthorizationObj
    End Sub
#End Region
End Class
