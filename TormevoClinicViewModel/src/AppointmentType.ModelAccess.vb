''' <summary>
''' The appointment type view model's model access and the loads that screens make by clinic or ID.
''' </summary>
Partial Public Class AppointmentType

    Public ReadOnly Property AppointmentTypeModel As Model.AppointmentType
        Get
            Return m_AppointmentType
        End Get
    End Property

    ''' <summary>The wrapped model; the time slot screens read it under this name.</summary>
    Public ReadOnly Property AppointmentType As Model.AppointmentType
        Get
            Return m_AppointmentType
        End Get
    End Property

    Public ReadOnly Property CreatedDate As Date
        Get
            Return m_AppointmentType.CreatedDate
        End Get
    End Property

    Public ReadOnly Property CreatedByAppUserID As Integer
        Get
            Return m_AppointmentType.CreatedByAppUserID
        End Get
    End Property

    Public ReadOnly Property LastModifiedDate As Date
        Get
            Return m_AppointmentType.LastModifiedDate
        End Get
    End Property

    Public ReadOnly Property LastModifiedByAppUserID As Integer
        Get
            Return m_AppointmentType.LastModifiedByAppUserID
        End Get
    End Property

    Public Shared Function GetByClinic(ClinicID As Integer) As List(Of AppointmentType)
        Return Tormevo.Model.AppointmentModule.GetAllAppointmentTypes(ClinicID).Select(Function(_AT) New AppointmentType(_AT)).ToList()
    End Function

    ''' <summary>The appointment type of that ID; Nothing when there is none.</summary>
    Public Shared Function GetAppointmentTypebyID(ID As Integer) As AppointmentType
        Dim appointmentType As Tormevo.Model.AppointmentType = Tormevo.Model.DataServicesFactory.GetAppointmentDataService().GetAppointmentTypeByID(ID)
        Return If(appointmentType Is Nothing, Nothing, New AppointmentType(appointmentType))
    End Function

End Class
