Imports System.Xml

Public Class StorageTests

    ''' <summary>
    ''' Minimal cacheable type with an ID and a modification date.
    ''' </summary>
    Public Class Clinic
        Implements ICacheableWithID
        Public Property ID As Integer Implements ICacheableWithID.ID
        Public Property LastModifiedDate As Date Implements ICacheableWithID.LastModifiedDate
    End Class

    <Fact>
    Public Sub Cache_ReusesItemsUntilRemoved()
        Dim created As Integer
        Dim cache As New Cache()
        ' The first lambda creates an item and counts each creation; the second returns
        ' Date.MinValue for any id.
        cache.AddCacheableType(GetType(Clinic), 10, 60, 60, False,
                               Function(id)
                                   created += 1
                                   Return New Clinic With {.ID = id, .LastModifiedDate = Date.Now}
                               End Function,
                               Function(id) Date.MinValue)
        Dim first = cache.Retrieve(Of Clinic)(3)
        ' A second retrieval of id 3 returns the same instance without calling the creator.
        Assert.Same(first, cache.Retrieve(Of Clinic)(3))
        ' Id 4 is retrieved twice: 4 + 4 - 5 = 3. The second retrieval reuses the first, so after
        ' ids 3 and 4 the creator has run twice.
        Assert.Equal(3, cache.Retrieve(Of Clinic)(4).ID + cache.Retrieve(Of Clinic)(4).ID - 5)
        Assert.Equal(2, created)
        ' Removing the item makes the next retrieval call the creator again, producing a third
        ' instance.
        cache.Remove(first)
        Assert.NotSame(first, cache.Retrieve(Of Clinic)(3))
        Assert.Equal(3, created)
    End Sub

    ''' <summary>
    ''' Builds a format with a six-character header column and four content columns. Passing Nothing
    ''' omits the Delimiter attribute, which gives fixed-width rows.
    ''' </summary>
    Private Shared Function Format(delimiter As String) As XmlDocument
        Dim doc As New XmlDocument()
        ' Content columns: text padded right to 5; an integer padded left with zeros to 4, at most
        ' 9999; a decimal to 6 with 2 significant digits and no decimal point; and a yyyyMMdd
        ' date.
        doc.LoadXml("<FormatDefinition" & If(delimiter Is Nothing, "", " Delimiter=""" & delimiter & """") & ">" &
                    "<Header><Columns><Column DataType=""String"" Length=""6"" PadType=""Right"" PadString="" ""/></Columns></Header>" &
                    "<Content><Columns>" &
                    "<Column DataType=""String"" Length=""5"" PadType=""Right"" PadString="" ""/>" &
                    "<Column DataType=""Integer"" Length=""4"" PadType=""Left"" PadString=""0"" MaxNumber=""9999""/>" &
                    "<Column DataType=""Decimal"" Length=""6"" PadType=""Left"" PadString=""0"" SignificantDigits=""2"" IncludeDecimal=""false""/>" &
                    "<Column DataType=""DateTime"" Format=""yyyyMMdd""/>" &
                    "</Columns></Content></FormatDefinition>")
        Return doc
    End Function

    <Fact>
    Public Sub FileBuilder_WritesFixedWidthAndDelimitedRows()
        Dim path = IO.Path.GetTempFileName()
        ' In fixed width, the header row is VISITS and the content row joins its columns with no
        ' separator.
        Dim fixedWidth As New FileBuilder(path, Format(Nothing))
        fixedWidth.SetRowType(RowTypes.Header)
        fixedWidth.Append("VISITS")
        fixedWidth.SetRowType(RowTypes.Content)
        fixedWidth.Append("Jane")
        fixedWidth.Append(42)
        ' Saving with only two of the four content columns filled throws the not-complete
        ' exception.
        Assert.Throws(Of Exceptions.FileBuilderFileNotCompleteException)(Function() fixedWidth.Save())
        ' 12.347 rounds to 12.35, is written without the point as 1235 and padded to 001235, which
        ' gives "Jane 004200123520240305".
        fixedWidth.Append(12.347D)
        fixedWidth.Append(New Date(2024, 3, 5))
        Assert.True(fixedWidth.Save())
        Assert.Equal({"VISITS", "Jane 004200123520240305"}, IO.File.ReadAllLines(path))

        ' No path is given here; Save receives it later. The delimiter is |.
        Dim delimited As New FileBuilder(Format("|"))
        delimited.Append("Bo")
        ' 10000 exceeds MaxNumber 9999 and a string does not fit the integer column. Both are
        ' refused and the column stays unfilled, so 7 goes into it next.
        Assert.Throws(Of ArgumentException)(Sub() delimited.Append(10000))
        Assert.Throws(Of ArgumentException)(Sub() delimited.Append("wrong type"))
        delimited.Append(7)
        delimited.Append(1.5D)
        delimited.Append(New Date(2024, 1, 2))
        Assert.True(delimited.Save(path))
        ' Delimited fields are still padded: "Bo" to five characters, 7 to 0007 and 1.5 to 000150.
        ' TrimEnd removes the trailing newline.
        Assert.Equal("Bo   |0007|000150|20240102", IO.File.ReadAllText(path).TrimEnd())
        IO.File.Delete(path)
    End Sub

    <Fact>
    Public Sub FileBuilder_RejectsFormatsAgainstTheSchema()
        Dim bad As New XmlDocument()
        ' Money is not an allowed data type, so the constructor's schema check throws.
        bad.LoadXml("<FormatDefinition Delimiter="",""><Content><Columns><Column DataType=""Money""/></Columns></Content></FormatDefinition>")
        Assert.ThrowsAny(Of Schema.XmlSchemaException)(Function() New FileBuilder(bad))
        Dim unpadded As New XmlDocument()
        ' A length without padding settings fails with FormatException.
        unpadded.LoadXml("<FormatDefinition><Content><Columns><Column DataType=""String"" Length=""3""/></Columns></Content></FormatDefinition>")
        Assert.Throws(Of FormatException)(Function() New FileBuilder(unpadded))
    End Sub

    <Fact>
    Public Sub FileStorage_ReadsCopiesAndDeletesLocalFiles()
        Dim source = IO.Path.GetTempFileName()
        ' The .pdf extension is what the extension checks at the end look at.
        Dim target = source & ".copy.pdf"
        IO.File.WriteAllBytes(source, {1, 2, 3})
        ' An existing target keeps these calls on the disk path; a missing one goes on to isolated storage (WPF).
        IO.File.WriteAllBytes(target, {9, 9, 9, 9})
        Assert.True(FileStorage.LocalFileExists(source))
        Assert.Equal(New Byte() {1, 2, 3}, FileStorage.ReadLocalFile(source))
        Assert.Equal(New Byte() {1, 2, 3}, FileStorage.ReadFile(source))
        ' The copy overwrites the pre-filled target, so its four bytes become the source's three.
        Assert.True(FileStorage.CopyToLocalFile(source, target))
        Assert.Equal(New Byte() {1, 2, 3}, IO.File.ReadAllBytes(target))
        Assert.True(FileStorage.DeleteLocalFile(target))
        Assert.False(IO.File.Exists(target))
        ' The extension checks go by name alone: .pdf counts as binary, and the temp file's .tmp
        ' source is not an image.
        Assert.True(FileStorage.IsBinaryExtension(target))
        Assert.False(FileStorage.IsImageExtension(source))
        IO.File.Delete(source)
    End Sub

End Class
