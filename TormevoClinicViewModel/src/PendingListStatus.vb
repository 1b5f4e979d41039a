''' <summary>
''' Wraps the model pending-list status. Equality and hash use ID only, so two wrappers of the
''' same status match in lists and selections.
''' </summary>
Public Class PendingListStatus

    ''' <summary>ctPendingListStatusID of an entry still waiting on the list.</summary>
    Public Const Active As Integer = 1
    ''' <summary>ctPendingListStatusID of an entry served out of order (with an override reason).</summary>
    Public Const Override As Integer = 2
    ''' <summary>ctPendingListStatusID of an entry removed from the list (or cleared with it).</summary>
    Public Const Removed As Integer = 3

    Private m_PendingListStatusModel As Model.PendingListStatus
    Public ReadOnly Property PendingListStatusModel As Model.PendingListStatus
        Get
            Return m_PendingListStatusModel
        End Get
    End Property

    Public ReadOnly Property ID As Integer
        Get
            Return m_PendingListStatusModel.ID
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return m_PendingListStatusModel.Name
        End Get
    End Property

    Public ReadOnly Property DisplayOrder As Integer
        Get
            Return m_PendingListStatusModel.DisplayOrder
        End Get
    End Property

    ''' <summary>
    ''' The model must be non-null, because ID, Name and DisplayOrder read through it on every
    ''' call.
    ''' </summary>
    Sub New(m_PendingListStatusModelObj As Model.PendingListStatus)
        m_PendingListStatusModel = m_PendingListStatusModelObj
    End Sub

    ''' <summary>
    ''' TypeOf also accepts subclasses, so only the ID decides equality.
    ''' </summary>
    Overrides Function Equals(ByVal obj As Object) As Boolean
        If (obj Is Nothing OrElse Not TypeOf obj Is PendingListStatus) Then
            Return False
        End If

        Dim tmpItem As PendingListStatus = CType(obj, PendingListStatus)
        Return tmpItem.ID = ID
    End Function
    Overrides Function GetHashCode() As Integer
        Return ID.GetHashCode
    End Function
End Class
