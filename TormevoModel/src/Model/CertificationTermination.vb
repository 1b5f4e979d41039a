Namespace Tormevo.Model

    ''' <summary>
    ''' The early end of a certification: when, why and by whom.
    ''' </summary>
    Public Class CertificationTermination
        Inherits ModelBase

        Public Property CertificationID As Integer
        Public Property TerminationDate As Date
        Public Property TerminatedByAppUserID As Integer
        Public Property TerminationReasonID As Integer
        Public Property TerminationReason As Lookup.CertificationTerminationReason
        ''' <summary>Set when the certification was reinstated after the termination.</summary>
        Public Property ReinstationDate As Date?

        ''' <summary>Saves the termination; returns its ID.</summary>
        Public Function AddOrUpdateCertificationTermination() As Integer
            Return DataServicesFactory.GetCertificationDataService().SaveCertificationTermination(Me)
        End Function

    End Class

End Namespace
