Namespace Tormevo.Model

    ''' <summary>
    ''' Duplicate individual link record, as the view models read it: IndividualID is the primary
    ''' individual, DuplicateIndividualID the one linked to it as its duplicate.
    ''' </summary>
    Public Class DuplicateIndividualLink
        Inherits ModelBase

        Public Property IndividualID As Integer
        Public Property DuplicateIndividual As Individual
        Public Property DuplicateIndividualID As Integer
        Public Property IsUnlinked As Boolean

        ''' <summary>The links the individual is in, on either side; with ActiveOnly, unlinked ones are left out.</summary>
        Public Shared Function GetDuplicateIndividualLinksByIndividualID(IndividualID As Integer, ActiveOnly As Boolean) As List(Of DuplicateIndividualLink)
            Return DataServicesFactory.GetFamilyDataservice().GetDuplicateIndividualLinksByIndividualID(IndividualID, ActiveOnly)
        End Function

        ''' <summary>How many of those links join the individual to one that has a CNDS participant ID.</summary>
        Public Shared Function GetDuplicateIndividualLinksWithCndsIdCountByIndividualID(IndividualID As Integer, ActiveOnly As Boolean) As Integer
            Return DataServicesFactory.GetFamilyDataservice().GetDuplicateIndividualLinksWithCndsIdCountByIndividualID(IndividualID, ActiveOnly)
        End Function

        Public Shared Function GetIndividualByID(IndividualID As Integer) As Individual
            Return DataServicesFactory.GetFamilyDataservice().GetIndividual(IndividualID)
        End Function

        ''' <summary>
        ''' Whether DuplicateIndividualID may be linked to IndividualID as its duplicate: not when the
        ''' duplicate is already a primary, the primary is already a duplicate, or the duplicate is
        ''' already linked to another primary (active links only).
        ''' </summary>
        Public Shared Function CanAddDuplicateIndividualLink(IndividualID As Integer, DuplicateIndividualID As Integer) As DuplicateIndividualValidation
            Dim links = GetDuplicateIndividualLinksByIndividualID(IndividualID, True).Concat(GetDuplicateIndividualLinksByIndividualID(DuplicateIndividualID, True)).ToList()
            Dim status = DuplicateIndividualLinkValidationStatus.IsValid
            If links.Any(Function(l) l.IndividualID = DuplicateIndividualID) Then
                status = DuplicateIndividualLinkValidationStatus.DuplicateIndividualExistedAsPrimary
            ElseIf links.Any(Function(l) l.DuplicateIndividualID = IndividualID) Then
                status = DuplicateIndividualLinkValidationStatus.PrimaryIndividualExistedAsDuplicate
            ElseIf links.Any(Function(l) l.DuplicateIndividualID = DuplicateIndividualID) Then
                status = DuplicateIndividualLinkValidationStatus.PrimaryIndividualLinked
            End If
            Return New DuplicateIndividualValidation With {.ValidationStatus = status}
        End Function

        ''' <summary>Saves the new link.</summary>
        Public Sub Add()
            ID = DataServicesFactory.GetFamilyDataservice().AddDuplicateIndividualLink(Me)
        End Sub

        ''' <summary>Marks the link unlinked in the store.</summary>
        Public Sub UnLink()
            DataServicesFactory.GetFamilyDataservice().UnlinkDuplicateIndividualLink(ID)
        End Sub

    End Class

    ''' <summary>The answer of DuplicateIndividualLink.CanAddDuplicateIndividualLink.</summary>
    Public Class DuplicateIndividualValidation
        Public Property ValidationStatus As DuplicateIndividualLinkValidationStatus
    End Class

End Namespace
