''' <summary>
''' Wraps a Model.AppointmentMadeType and exposes its ID, Name and DisplayOrder read-only, reading
''' each from the wrapped model on every access. Equality and hashing use the ID alone, so two
''' wrappers around different model instances with the same ID compare equal, which lets list
''' lookups and selections match by ID.
''' </summary>
Public Class AppointmentMadeType
    Private m_AppointmentMadeTypeModel As Model.AppointmentMadeType
    Public ReadOnly Property AppointmentMadeTypeModel As Model.AppointmentMadeType
        Get
            Return m_AppointmentMadeTypeModel
        End Get
    End Property

    Public ReadOnly Property ID As Integer
        Get
            Return m_AppointmentMadeTypeModel.ID
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return m_AppointmentMadeTypeModel.Name
        End Get
    End Property

    Public ReadOnly Property DisplayOrder As Integer
        Get
            Return m_AppointmentMadeTypeModel.DisplayOrder
        End Get
    End Property

    Sub New(AppointmentMadeTypeModelObj As Model.AppointmentMadeType)
        ' The model is stored as given with no null check; with Nothing, every property and
        ' Equals/GetHashCode throws NullReferenceException.
        m_AppointmentMadeTypeModel = AppointmentMadeTypeModelObj
    End Sub

    Overrides Function Equals(ByVal obj As Object) As Boolean
        If (obj Is Nothing OrElse Not TypeOf obj Is AppointmentMadeType) Then
            Return False
        End If

        Dim tmpItem As AppointmentMadeType = CType(obj, AppointmentMadeType)
        Return tmpItem.ID = ID
    End Function
    Overrides Function GetHashCode() As Integer
        Return ID.GetHashCode
    End Function
    ''' <summary>The made type of a walk-in appointment made when the family is checked in at the clinic dashboard.</summary>
    Public Const CheckIn As Integer = 4

End Class
