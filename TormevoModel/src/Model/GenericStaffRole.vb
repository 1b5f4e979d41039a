Namespace Tormevo.Model
    ''' <summary>
    ''' Generic Staff Role record, as the view models read it.
    ''' </summary>
    Public Class GenericStaffRole
        Inherits ModelBase

        Public Property SequenceNumber As Integer
        Public Property AppRole As AppRole
        Public Property IsActive As Boolean
        Public Property Clinic As Clinic
        Public Property AppRoleID As Integer

        ''' <summary>The role's name, followed by the sequence number when it is positive ("Nurse 2").</summary>
        Public ReadOnly Property Name As String
            Get
                If AppRole Is Nothing Then Return Nothing
                Return If(SequenceNumber > 0, AppRole.Name & " " & SequenceNumber, AppRole.Name)
            End Get
        End Property
    End Class
End Namespace
