
Imports Tormevo.Framework.Formatting

''' <summary>
''' Checks the framework's text, serialization, XML, reflection, US formatting and statistics
''' helpers against fixed inputs.
''' </summary>
Public Class HelperTests

    ''' <summary>
    ''' Serializable is needed for the binary round trips. Inner makes the type nested, so property
    ''' paths and nested XML can be checked.
    ''' </summary>
    <Serializable>
    Public Class Visit
        Public Property Name As String
        Public Property Room As Integer
        Public Property Inner As Visit
    End Class

    Public Enum Level
        ''' <summary>
        ''' Only State has a Description attribute; Clinic checks the fallback to the member name.
        ''' </summary>
        <System.ComponentModel.Description("State Agency")> State
        Clinic
    End Enum

    <Fact>
    Public Sub EnumDescription_FallsBackToName()
        Assert.Equal("State Agency", Tormevo.Framework.Enums.GetDescription(Level.State))
        Assert.Equal("Clinic", Tormevo.Framework.Enums.GetDescription(Level.Clinic))
    End Sub

    <Fact>
    Public Sub TextHelpers()
        ' The expected result shows the text trimmed, inner whitespace collapsed, apostrophes,
        ' commas and periods removed, and everything upper-cased.
        Assert.Equal("JOHN OCONNOR JR", Text.Normalize("  John  O'Connor, Jr.  "))
        Assert.Equal("abc", Text.RemoveCharacters("a-b.c", {"-"c, "."c}))
        ' Characters map by position: the nth character of the first array is replaced by the nth
        ' of the second.
        Assert.Equal("a_b_c", Text.ReplaceCharacters("a-b.c", {"-"c, "."c}, {"_"c, "_"c}))
        ' Arrays of different lengths are refused with ArgumentException.
        Assert.Throws(Of ArgumentException)(Function() Text.ReplaceCharacters("x", {"-"c}, {}))
        ' The Remove extension takes several strings and strips every occurrence: "a" and both "-"
        ' go, which leaves "bc".
        Assert.Equal("bc", "a-b-c".Remove("a", "-"))
    End Sub

    <Fact>
    Public Sub XmlAndSerializationHelpers()
        Dim visit As New Visit With {.Name = "Checkup", .Room = 4, .Inner = New Visit With {.Name = "Lab"}}
        ' Round trip through XML text; the nested Inner survives deserialization by type.
        Dim xmlText = Tormevo.Framework.Serialization.Xml.SerializeToString(visit)
        Dim back = CType(Tormevo.Framework.Serialization.Xml.Deserialize(xmlText, GetType(Visit)), Visit)
        Assert.Equal("Lab", back.Inner.Name)
        ' The binary deserializer takes no type, and the cast recovers the Visit.
        Assert.Equal(4, CType(Tormevo.Framework.Serialization.Binary.Deserialize(Tormevo.Framework.Serialization.Binary.SerializeToByteArray(visit)), Visit).Room)
        ' XPath //Name returns the first Name in document order, which is the outer one, so the
        ' result is Checkup rather than Lab.
        Assert.Equal("Checkup", Tormevo.Framework.Xml.XmlDOM(xmlText).SelectSingleNode("//Name").InnerText)
        Dim path = IO.Path.GetTempFileName()
        ' One temp file serves the binary and then the XML file round trips; each save overwrites
        ' it.
        Tormevo.Framework.Serialization.Binary.SerializeToFile(visit, path)
        Assert.Equal(4, CType(Tormevo.Framework.Serialization.Binary.DeserializeFile(path), Visit).Room)
        Tormevo.Framework.Serialization.Xml.SerializeToFile(visit, path)
        Assert.Equal("Lab", CType(Tormevo.Framework.Serialization.Xml.DeserializeFile(path, GetType(Visit)), Visit).Inner.Name)
        IO.File.Delete(path)
        ' Malformed XML gives Nothing rather than an exception.
        Assert.Null(Tormevo.Framework.Xml.XmlDOM("<unclosed>"))
    End Sub

    ''' <summary>
    ''' Weight is nullable so that ToDataTable's handling of Nullable(Of Decimal) can be checked.
    ''' </summary>
    Public Class Weighing
        Public Property Name As String
        Public Property Weight As Decimal?
    End Class

    <Fact>
    Public Sub ToDataTable_TakesNullableProperties()
        ' The column takes the underlying Decimal type rather than the nullable one, and the
        ' missing weight is stored as DBNull.
        Dim table = {New Weighing With {.Name = "Jane", .Weight = 7.5D}, New Weighing With {.Name = "Bo"}}.ToDataTable()
        Assert.Equal(GetType(Decimal), table.Columns("Weight").DataType)
        Assert.Equal(7.5D, table.Rows(0)("Weight"))
        Assert.Equal(DBNull.Value, table.Rows(1)("Weight"))
    End Sub

    <Fact>
    Public Sub CreateNewGeneric_ClosesTheGenericTypeOverTheGivenTypes()
        ' The first argument's generic definition is closed over the given types: List(Of Object)
        ' with Integer becomes List(Of Integer).
        Assert.IsType(Of List(Of Integer))(ExtensionMethods.CreateNewGeneric(Of List(Of Object), Type)(New List(Of Object), GetType(Integer)))
        Assert.IsType(Of Dictionary(Of String, Integer))(ExtensionMethods.CreateNewGeneric(Of Dictionary(Of Object, Object), Type, Type)(New Dictionary(Of Object, Object), GetType(String), GetType(Integer)))
    End Sub

    <Fact>
    Public Sub XmlDeserializeFile_ReleasesAMalformedFile()
        Dim path = IO.Path.GetTempFileName()
        ' Truncated XML must raise InvalidOperationException or a type derived from it.
        IO.File.WriteAllText(path, "<Visit><Name>")
        Assert.ThrowsAny(Of InvalidOperationException)(Function() Tormevo.Framework.Serialization.Xml.DeserializeFile(path, GetType(Visit)))
        ' Rewriting and deleting the file after the failed read is how this test checks that the
        ' read let go of the file.
        IO.File.WriteAllText(path, "<Visit />")
        IO.File.Delete(path)
    End Sub

    <Fact>
    Public Sub TypeImplementsInterface_TellsClosedGenericsApart()
        ' List(Of Integer) implements IList(Of Integer) but not IList(Of String), so the check
        ' compares closed generic types exactly.
        Assert.True(Reflection.TypeImplementsInterface(GetType(List(Of Integer)), GetType(IList(Of Integer))))
        Assert.False(Reflection.TypeImplementsInterface(GetType(List(Of Integer)), GetType(IList(Of String))))
    End Sub

    <Fact>
    Public Sub XmlValidation_ReportsSchemaErrors()
        Dim xsd = "<xs:schema xmlns:xs='http://www.w3.org/2001/XMLSchema'><xs:element name='Room' type='xs:int'/></xs:schema>"
        ' A valid document passes without exception; Validate reads the schema from the stream.
        Tormevo.Framework.Xml.Validate(Tormevo.Framework.Xml.XmlDOM("<Room>4</Room>"), New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(xsd)))
        ' "four" is not an xs:int, so validation throws a schema exception.
        Assert.ThrowsAny(Of System.Xml.Schema.XmlSchemaException)(Sub() Tormevo.Framework.Xml.Validate(Tormevo.Framework.Xml.XmlDOM("<Room>four</Room>"), New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(xsd))))
    End Sub

    <Fact>
    Public Sub ReflectionHelpers()
        Dim visit As New Visit With {.Name = "Checkup", .Inner = New Visit With {.Name = "Lab"}}
        ' A dotted path walks the nested properties.
        Assert.Equal("Lab", Reflection.GetPropertyFromPath(Of String)(visit, "Inner.Name"))
        ' Lower-case "name" still finds Name, so this lookup ignores case.
        Assert.Equal("Checkup", Reflection.GetPropertyValue(visit, "name"))
        ' Visit has three public properties: Name, Room and Inner.
        Assert.Equal(3, Reflection.FindProperties(GetType(Visit)).Count)
        ' The non-generic IList counts too.
        Assert.True(Reflection.TypeImplementsInterface(GetType(List(Of Integer)), GetType(IList)))
    End Sub

    <Fact>
    Public Sub UsFormatting_Phone()
        ' Dots are stripped, and ten digits are formatted as area code, exchange and line.
        Assert.Equal("(212) 555-1234", US.FormatPhoneNumber("212.555.1234"))
        ' With an empty first argument, the seven digits of the second are formatted without an
        ' area code.
        Assert.Equal("555-1234", US.FormatPhoneNumber("", "5551234"))
        ' Digits beyond the tenth become an extension after " x".
        Assert.Equal("(212) 555-1234 x567", US.FormatPhoneNumber("2125551234567"))
        Assert.Equal("2125551234", US.UnformatPhoneNumber("(212) 555-1234"))
        ' FormatPhone returns text it cannot format unchanged.
        Assert.Equal("bad", US.FormatPhone("bad"))
        ' With 911 in place of 212, the same digit count throws FormatException.
        Assert.Throws(Of FormatException)(Function() US.FormatPhoneNumber("9115551234567"))
        Assert.True(US.ValidatePhoneNumber("(212) 555-1234"))
        ' Area code 555 fails validation, and so does a seven-digit number without an area code.
        Assert.False(US.ValidatePhoneNumber("(555) 555-1234"))
        Assert.False(US.ValidatePhoneNumber("555-1234"))
    End Sub

    <Fact>
    Public Sub UsFormatting_SsnZipAndAddress()
        Assert.True(US.ValidateSSN("123-45-6789"))
        ' An SSN starting 666 is refused.
        Assert.False(US.ValidateSSN("666-45-6789"))
        Dim wrongFormat As Boolean
        ' An SSN starting 000 is refused while the out flag stays False, so this refusal is not
        ' reported as a wrong format.
        Assert.False(US.ValidateSSN("000-12-3456", wrongFormat))
        Assert.False(wrongFormat)
        ' A space between the five- and four-digit parts becomes a hyphen; four digits alone
        ' throw.
        Assert.Equal("12345-6789", US.FormatZipCode("12345 6789"))
        Assert.Throws(Of FormatException)(Function() US.FormatZipCode("1234"))
        Assert.True(US.ValidateZipCode("12345-6789"))
        Assert.False(US.ValidateZipCode("00000"))
        ' Empty and Nothing parts are skipped without extra separators, and the nine-digit ZIP is
        ' hyphenated.
        Assert.Equal("1 Main St, Springfield, IL 62701-1234", US.FormatAddress(Nothing, "1 Main St", "", Nothing, "Springfield", Nothing, "IL", "627011234", False))
        ' With the final True, the last name comes first; the middle name shrinks to a capitalised
        ' initial with a period.
        Assert.Equal("Doe, John Q. Jr", US.FormatFullName("John", "quincy", "Doe", "Jr", True))
        ' The culture is fixed to en-US before the currency checks, because the symbol and
        ' separators follow the current culture.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Assert.Equal("$1,234.50", US.FormatCurrency(1234.5, 2))
        ' Unformatting drops the symbol and the group separator but keeps the two decimals.
        Assert.Equal("1234.50", US.UnformatCurrency("$1,234.50"))
    End Sub

    <Fact>
    Public Sub Statistics_NormalDistribution()
        ' Phi(0) is 0.5 and Phi(1.96) is about 0.975, while QPhi(1.96) is about 0.025, the upper
        ' tail.
        Assert.Equal(0.5, Statistics.Phi(0).Value, 6)
        Assert.Equal(0.975, Statistics.Phi(1.96).Value, 3)
        Assert.Equal(0.025, Statistics.QPhi(1.96).Value, 3)
        ' Symmetry check: Phi(1) equals 1 - Phi(-1) to six places.
        Assert.Equal(1 - Statistics.Phi(-1.0).Value, Statistics.Phi(1.0).Value, 6)
        ' A Nothing input gives Nothing.
        Assert.Null(Statistics.Phi(CType(Nothing, Decimal?)))
    End Sub

End Class
