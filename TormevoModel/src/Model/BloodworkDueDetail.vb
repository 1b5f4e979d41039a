Namespace Tormevo.Model

    ''' <summary>
    ''' When the bloodwork of a (temporary) certification is due.
    ''' </summary>
    Public Class BloodworkDueDetail
        Inherits ModelBase

        Public Property CertificationID As Integer
        Public Property DueDate As Date

    End Class

End Namespace
