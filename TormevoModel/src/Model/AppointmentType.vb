Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment type record, as the view models read it.
    ''' </summary>
    Public Class AppointmentType
        Inherits ModelBase

        Public Property AppointmentTypeWicCategories As List(Of AppointmentTypeWicCategory)
        Public Property ClinicID As Integer
        Public Property DefaultTime As Integer
        Public Property DisplayOrder As Integer
        Public Property IncreamentalDuration As Integer
        Public Property IsAvailableOnline As Boolean
        Public Property IsAvailableOpenAccess As Boolean
        Public Property IsEnabled As Boolean
        Public Property IsNonWic As Boolean
        Public Property IsNutritionEducationSubType As Boolean
        Public Property IsOverbookingAllowed As Boolean
        Public Property IsSystemDefined As Boolean
        Public Property MaximumTime As Integer
        Public Property MinimumTime As Integer
        Public Property Name As String
        Public Property ctApptTypeID As Integer


        ''' <summary>Whether the type can be booked; the calendar calls an enabled type active.</summary>
        Public ReadOnly Property IsActive As Boolean
            Get
                Return IsEnabled
            End Get
        End Property

    End Class

End Namespace
