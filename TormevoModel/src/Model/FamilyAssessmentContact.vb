Namespace Tormevo.Model

    ''' <summary>
    ''' Family assessment contact record, as the view models read it.
    ''' </summary>
    Public Class FamilyAssessmentContact
        Inherits ModelBase

        Public Property ContactDate As Date
        Public Property ContactStaffAppUser As AppUser
        Public Property Family As Family
        ''' <summary>The assessment's answers; Nothing where the question was not answered.</summary>
        Public Property HasSmokerInHouse As Boolean?
        Public Property HasAdequateHouseholdFoodStorageAndPreparation As Boolean?
        Public Property HasHouseholdFoodInsecurity As Boolean?

        ''' <summary>Stores the contact (new, or changed) for its family and takes its ID.</summary>
        Public Sub Save()
            ID = DataServicesFactory.GetFamilyDataservice().SaveFamilyAssessmentContact(Me)
        End Sub

        ''' <summary>The family's stored assessment contacts, latest first.</summary>
        Public Shared Function GetFamilyAssessmentContacts(FamilyID As Integer) As List(Of FamilyAssessmentContact)
            Return If(DataServicesFactory.GetFamilyDataservice().GetFamilyAssessmentContacts(FamilyID), New List(Of FamilyAssessmentContact)) _
                .OrderByDescending(Function(c) c.ContactDate).ThenByDescending(Function(c) c.ID).ToList()
        End Function

        ''' <summary>Someone smokes or vapes around the family (the smoking question answered Yes).</summary>
        Public ReadOnly Property HasCurrentNicotineUse As Boolean
            Get
                Return HasSmokerInHouse.GetValueOrDefault()
            End Get
        End Property

    End Class

End Namespace
