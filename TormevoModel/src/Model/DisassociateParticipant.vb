Namespace Tormevo.Model

    ''' <summary>
    ''' A decision that two participants found as a possible dual participation are different
    ''' people: the individual, and the other individual (of this state) or the other state's
    ''' participant.
    ''' </summary>
    Public Class DisassociateParticipant
        Inherits ModelBase

        Public Property IndividualID As Integer
        Public Property DisassociateIndividualID As Integer?
        Public Property DisassociateOtherStateParticipantID As Long?

        ''' <summary>Stores the decision (new, or changed) and takes its ID.</summary>
        Public Sub AddOrUpdate()
            ID = DataServicesFactory.GetFamilyDataservice().SaveDisassociateParticipant(Me)
        End Sub

    End Class

End Namespace
