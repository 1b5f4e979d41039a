''' <summary>
''' A family made by the intake popup (ApplicantVM) with its parent/guardian 1, through the model's business objects against
''' the stand-in.
''' </summary>
<Collection("DataServices")>
Public Class ParentGuardianIntakeTests

    Private ReadOnly m_Client As ParentGuardianIntakeClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of ParentGuardianIntakeClient)()
    End Sub

    ''' <summary>
    ''' Intake with a parent/guardian, then the family as Prepare Food Instruments, Prepare Farmers Market FIs and the
    ''' communication queue read it (the family, and an individual's family): each carries the parent/guardian's name under
    ''' its ParentGuardian1ID.
    ''' </summary>
    <Fact>
    Public Sub AFamilyMadeByIntakeCarriesItsParentGuardian1()
        Assert.Equal("Gina Intake47|Gina Intake47|Gina Intake47", m_Client.SaveByIntakeAndReadParentGuardian1("Intake47"))
    End Sub

End Class

''' <summary>The calls of ParentGuardianIntakeTests, made in the client's domain.</summary>
Public Class ParentGuardianIntakeClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Saves a new family with parent/guardian 1 and a woman as ApplicantVM's Save does; answers parent/guardian 1's full
    ''' name from the family read, from its member's family and from the parent/guardian read by the family's ParentGuardian1ID.
    ''' </summary>
    Public Function SaveByIntakeAndReadParentGuardian1(LastName As String) As String
        Dim created As New Family With {.ClinicID = 1, .PhysicalAddress = New Address, .AllIndividuals = New List(Of Individual), .LivingIndividuals = New List(Of Individual),
            .ParentGuardian1 = New ParentGuardianCareTaker With {.FirstName = "Gina", .LastName = LastName, .DateOfBirth = #1990-05-06#, .IsParticipant = True}}
        Dim woman As New Woman With {.FirstName = "Gina", .LastName = LastName, .DateOfBirth = #1990-05-06#, .IsWoman = True}
        Assert.True(created.SaveFamilyAndIndividuals(New List(Of Individual) From {woman}))
        Dim family = Tormevo.Model.Family.GetFamily(created.ID)
        Assert.NotEqual(0, family.ParentGuardian1ID)
        Assert.Equal(family.ParentGuardian1ID, family.ParentGuardian1.ID)
        Return String.Join("|", family.ParentGuardian1.FullName, Tormevo.Model.Family.GetIndividual(woman.ID).Family.ParentGuardian1.FullName,
                           Tormevo.Model.Family.GetParentGuardianCareTaker(family.ParentGuardian1ID).FullName)
    End Function

End Class
