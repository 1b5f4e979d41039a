Namespace Tormevo.Model
    ''' <summary>
    ''' Individual Scanned Document record, as the view models read it.
    ''' </summary>
    Public Class IndividualScannedDocument
        ''' <summary>
        ''' Each instance pairs one scanned document with its source: ProofOfPregnancy, ChildGrowth
        ''' or ProofOfIncome, as GetIndividualScannedDocuments sets them.
        ''' </summary>
        Public Property DocumentType As ScannedDocumentType
        Public Property ScannedDocument As ScannedDocument
        ''' <summary>
        ''' The scanned documents kept for the individual, as stored: the proofs of pregnancy of a
        ''' woman's pregnancies, a child's growth documents and the family's proofs of income.
        ''' </summary>
        Public Shared Function GetIndividualScannedDocuments(FamilyID As Integer, IndividualID As Integer, IsWoman As Boolean) As List(Of IndividualScannedDocument)
            Dim result As New List(Of IndividualScannedDocument)
            ' IsWoman, not the type of the record read, chooses the branch, so a woman flag on a
            ' record that is not a Woman yields no pregnancy documents.
            Dim individual As Individual = Family.GetIndividual(IndividualID)
            If IsWoman Then
                ' TryCast gives Nothing when the individual is not found or is of another type,
                ' and then this branch adds nothing.
                Dim woman As Woman = TryCast(individual, Woman)
                If woman IsNot Nothing AndAlso woman.Pregnancies IsNot Nothing Then
                    For Each pregnancy As Pregnancy In woman.Pregnancies
                        AddDocuments(result, pregnancy.ScannedDocuments, ScannedDocumentType.ProofOfPregnancy)
                    Next
                End If
            Else
                Dim child As Child = TryCast(individual, Child)
                If child IsNot Nothing Then AddDocuments(result, child.ScannedDocuments, ScannedDocumentType.ChildGrowth)
            End If
            ' Income proofs are added for women and children alike, after the individual's own
            ' documents, so they come last in the list.
            Dim storedFamily As Family = Family.GetFamily(FamilyID)
            If storedFamily IsNot Nothing Then
                Dim income As IncomeContact = storedFamily.IncomeContact
                ' With an IncomeContactID, the contact read by that ID replaces the family's own
                ' IncomeContact, which is kept only when the read returns Nothing.
                If storedFamily.IncomeContactID.HasValue Then income = If(DataServicesFactory.GetFamilyDataservice().GetIncomeContact(storedFamily.IncomeContactID.Value), income)
                If income IsNot Nothing Then AddDocuments(result, income.ScannedDocuments, ScannedDocumentType.ProofOfIncome)
            End If
            Return result
        End Function

        Private Shared Sub AddDocuments(Result As List(Of IndividualScannedDocument), Documents As IEnumerable(Of ScannedDocument), DocumentType As ScannedDocumentType)
            ' A Nothing list adds nothing, so a pregnancy, child or contact without documents is
            ' skipped.
            If Documents Is Nothing Then Return
            Result.AddRange(Documents.Select(Function(d) New IndividualScannedDocument With {.DocumentType = DocumentType, .ScannedDocument = d}))
        End Sub

    End Class
End Namespace
