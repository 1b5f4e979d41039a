Namespace Tormevo.Model

    ''' <summary>
    ''' A family booked in a nutrition education class, named by its parent or guardian, as the
    ''' calendar lists the class's attendees.
    ''' </summary>
    Public Class CalendarResourceClassFamilyQuickInfo

        Public Property FamilyID As Integer
        Public Property ParentGuardianFirstName As String
        Public Property ParentGuardianLastName As String

    End Class

End Namespace
