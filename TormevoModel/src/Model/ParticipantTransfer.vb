Namespace Tormevo.Model
    ''' <summary>
    ''' Transfer of a family from one clinic to another.
    ''' </summary>
    Public Class ParticipantTransfer

        ''' <summary>
        ''' Moves the family from its clinic to the receiving clinic; False when the family is not (or no longer) at FromClinicID.
        ''' A moved family leaves the cache, so the next opening reads it at its new clinic.
        ''' </summary>
        Public Function TransferClinic(FamilyID As Integer, FromClinicID As Integer, ToClinicID As Integer, CommentThreadID As Integer?) As Boolean
            Dim moved = DataServicesFactory.GetFamilyDataservice().TransferFamilyClinic(FamilyID, FromClinicID, ToClinicID, CommentThreadID)
            If moved Then Cache.Remove(GetType(Family), FamilyID)
            Return moved
        End Function

        ''' <summary>The family as stored now.</summary>
        Public Function GetFamily(FamilyID As Integer) As Family
            Return Family.GetFamily(FamilyID)
        End Function

    End Class
End Namespace
