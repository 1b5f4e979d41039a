' Extends the base task context with the clinic being scheduled and the family currently selected.
Imports System.Linq.Expressions
Imports Tormevo.Model

Public Class ClinicCalendarTaskContext
    Inherits CalendarTaskContextBase

    Public Property Clinic As Tormevo.Model.Clinic
    Public Property SelectedFamily As Family
End Class
