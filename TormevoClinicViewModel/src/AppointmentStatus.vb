''' <summary>
''' Read-only view over a Model.AppointmentStatus: ID, Name and DisplayOrder are read from the
''' wrapped model on each access, and Equals and GetHashCode depend on the ID only, so wrappers with
''' equal IDs are interchangeable in collections and comparisons.
''' </summary>
Public Class AppointmentStatus
    Private m_AppointmentStatusModel As Model.AppointmentStatus
    Public ReadOnly Property AppointmentStatusModel As Model.AppointmentStatus
        Get
            Return m_AppointmentStatusModel
        End Get
    End Property

    Public ReadOnly Property ID As Integer
        Get
            Return m_AppointmentStatusModel.ID
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return m_AppointmentStatusModel.Name
        End Get
    End Property

    Public ReadOnly Property DisplayOrder As Integer
        Get
            Return m_AppointmentStatusModel.DisplayOrder
        End Get
    End Property

    Sub New(AppointmentStatusModelObj As Model.AppointmentStatus)
        m_AppointmentStatusModel = AppointmentStatusModelObj
    End Sub

    Overrides Function Equals(ByVal obj As Object) As Boolean
        If (obj Is Nothing OrElse Not TypeOf obj Is AppointmentStatus) Then
            Return False
        End If

        Dim tmpItem As AppointmentStatus = CType(obj, AppointmentStatus)
        ' Name and DisplayOrder are ignored; Nothing or an object of any other type is never
        ' equal.
        Return tmpItem.ID = ID
    End Function
    Overrides Function GetHashCode() As Integer
        Return ID.GetHashCode
    End Function
End Class
