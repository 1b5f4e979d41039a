''' <summary>
''' Checks pure model formatting with no data-services fixture: names built from trimmed, non-empty
''' parts, enum names spelled out with spaces, a WIC category read from a child, and a full address
''' joined from its filled lines.
''' </summary>
Public Class ParticipantTests

    <Fact>
    Public Sub NamesLeaveOutEmptyPartsAndSpellOutEnumNames()
        Assert.Equal("Ann Lee", Individual.FormatName(" Ann ", "", "Lee"))
        Assert.Equal("Not participating", Individual.GetWICStatusName(WicStatus.Not_participating.ToString()))
        Assert.Equal("Non Nursing Postpartum", Individual.GetWICCategoryName("NonNursingPostpartum"))
        Assert.Equal(WicCategory.Infant, New Child With {.WicCategory = WicCategory.Infant}.GetWICCategory())
        ' A plain Individual has no category, so GetWICCategory throws.
        Assert.Throws(Of InvalidOperationException)(Function() New Individual().GetWICCategory())
    End Sub

    <Fact>
    Public Sub FullAddressSkipsEmptyLinesAndCopiesAreIndependent()
        Dim home As New Address With {.StreetAddress1 = "12 Elm St", .StreetAddress2 = "", .City = "Salem",
                                      .State = New Lookup.State With {.Abbreviation = "OR"}, .ZipCode = "97301"}
        ' The empty StreetAddress2 leaves no extra comma.
        Assert.Equal("12 Elm St, Salem, OR 97301", home.GetFullAddress())

        Dim copy As New Address
        Address.CopyObject(home, copy)
        copy.City = "Bend"
        Assert.Equal("12 Elm St, Bend, OR 97301", copy.GetFullAddress())
        ' The copy's new city leaves home's city unchanged.
        Assert.Equal("Salem", home.City)
    End Sub

End Class
