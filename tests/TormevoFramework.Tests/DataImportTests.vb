Imports System.Data
Imports Tormevo.Framework.AppointmentExport

Public Class DataImportTests

    ''' <summary>
    ''' Target type for the row mapper and for the CSV reader, which fills Name and Zip from the
    ''' file's columns.
    ''' </summary>
    Public Class Patient
        Public Property Name As String
        Public Property Zip As String
    End Class

    ''' <summary>
    ''' Builds a two-row table with a text column followed by three integer month columns, so
    ''' columns 1 to 3 hold numbers. Row 0 is Clinic A with 1, 2, 3 and row 1 is Clinic B with 10,
    ''' 20, 30. The parser test relies on row 1 being Clinic B and on the column sums 11, 22 and 33.
    ''' </summary>
    Private Shared Function SampleTable() As DataTable
        Dim table As New DataTable()
        table.Columns.Add("Name")
        table.Columns.Add("Jan", GetType(Integer))
        table.Columns.Add("Feb", GetType(Integer))
        table.Columns.Add("Mar", GetType(Integer))
        table.Rows.Add("Clinic A", 1, 2, 3)
        table.Rows.Add("Clinic B", 10, 20, 30)
        Return table
    End Function

    <Fact>
    Public Sub DataTableParser_AppliesRulesInOrder()
        Dim map As New TableMap(7)
        ' One rule with identifier Name and order 0; its lambda reads row 1, column 0, which
        ' yields "Clinic B".
        map.AddMappingRule("Name", 0, Function(t) t.Rows(1)(0).ToString())
        ' Generates the identifiers M1 to M3 from the index lambda. The assertions show them
        ' taking row 0's values in columns 1 to 3 ("1", "2", "3"), and M3 getting order 3.
        map.AddMappingRulesForMultipleColumnsInASingleRow(Function(i) "M" & i, 1, 0, 0, 1, 3)
        ' Sum1 to Sum3 come from the lambda, which sums one integer column over both rows: column
        ' 1 gives 1 + 10 = 11, column 2 gives 22 and column 3 gives 33.
        map.AddMappingRulesForCalculatedRow(Function(i) "Sum" & i, 1, 10, 1, 3, Function(t, col) t.AsEnumerable().Sum(Function(r) r.Field(Of Integer)(col)).ToString())
        ' Item1 holds the produced data points; Item2 is expected to be empty when every rule
        ' succeeds.
        Dim result = DataTableParser.CreateDataPointsFromDataTableAndDataMap(SampleTable(), map)
        ' ToDictionary throws on a repeated key, so this line also requires every rule to yield a
        ' distinct identifier.
        Dim values = result.Item1.ToDictionary(Function(p) p.Identifier, Function(p) p.Value)
        Assert.Equal("Clinic B", values("Name"))
        Assert.Equal({"1", "2", "3"}, {values("M1"), values("M2"), values("M3")})
        Assert.Equal({"11", "22", "33"}, {values("Sum1"), values("Sum2"), values("Sum3")})
        Assert.Empty(result.Item2)
        ' The map can be indexed by identifier; the multi-column rule is expected to have given M3
        ' order 3.
        Assert.Equal(3, map("M3").Order)

        ' Row 5 does not exist in the two-row table, so this rule fails when evaluated. The parser
        ' is expected to let the IndexOutOfRangeException escape rather than collect it in Item2.
        map.AddMappingRule("Bad", 99, Function(t) t.Rows(5)(0).ToString())
        Assert.Throws(Of IndexOutOfRangeException)(Function() DataTableParser.CreateDataPointsFromDataTableAndDataMap(SampleTable(), map))
    End Sub

    <Fact>
    Public Sub DataTableMapper_MapsEachRow()
        ' The mapper applies a row-to-object lambda; only Name is set here, so Zip stays Nothing.
        Dim mapper As New DataTableMapper(Of Patient)(Function(r) New Patient With {.Name = r.Field(Of String)("Name")})
        ' Output follows table row order: Clinic A, then Clinic B.
        Assert.Equal({"Clinic A", "Clinic B"}, mapper.Map(SampleTable()).Select(Function(p) p.Name))
    End Sub

    <Fact>
    Public Sub CsvFiles_ReadIntoListsAndObjects()
        ' GetTempFileName creates an empty file, which is overwritten with a header line and two
        ' data rows. The first data row quotes a field that contains a comma.
        Dim path = IO.Path.GetTempFileName()
        IO.File.WriteAllText(path, "Name,Zip" & vbCrLf & """Doe, Jane"",12345" & vbCrLf & "Roe,54321" & vbCrLf)
        ' rows(0) is the header, so rows(1)(0) is the first data field. The expected value shows
        ' the quotes stripped and the embedded comma kept as part of the field.
        Dim rows = File.ReadCSVFile(path)
        Assert.Equal("Doe, Jane", rows(1)(0))
        Using stream = IO.File.OpenRead(path)
            ' The stream overload fills Patient properties from the columns named in the
            ' arguments; both rows come back in file order.
            Dim patients = File.ReadListFromCSVFile(Of Patient)(stream, "name", "zip")
            Assert.Equal({"12345", "54321"}, patients.Select(Function(p) p.Zip))
        End Using
        ' The second read has no header line; the XML format definition supplies the column layout
        ' instead.
        IO.File.WriteAllText(path, "Roe,54321" & vbCrLf)
        Dim named As New System.Xml.XmlDocument()
        ' The first column is named Name and typed String. The second has no Name, and the test
        ' expects it to be called Column2 and typed Integer.
        named.LoadXml("<FormatDefinition Delimiter="",""><Content><Columns><Column Name=""Name"" DataType=""String""/>" &
                      "<Column DataType=""Integer""/></Columns></Content></FormatDefinition>")
        Dim table = File.ReadCSVFile(path, named)
        Assert.Equal({"Name", "Column2"}, table.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        ' Comparing against the Integer 54321 rather than a string confirms that the DataType
        ' attribute converted the text.
        Assert.Equal(54321, table.Rows(0)("Column2"))
        IO.File.Delete(path)
    End Sub

    <Fact>
    Public Sub LineItemValidation_CollectsErrorsPerLine()
        ' One collection gathers messages across lines; LineNumber tags the messages that follow
        ' it.
        Dim v As New LineItemValidationCollection()
        v.LineNumber = 1
        Assert.True(v.ValidateStringImport("Name", "Jane", 4))
        Assert.True(v.ValidateWholeNumber("Visits", "12"))
        Assert.True(v.ValidateUniqueItem("Id", 5))
        Assert.True(v.IsValid())
        v.LineNumber = 2
        Assert.False(v.ValidateString("Name", " "))
        ' The value padded with spaces still counts as the word null.
        Assert.False(v.ValidateStringWordNull("Zip", " null "))
        ' "1.5" fails the all-digits check, and its message speaks of a whole number.
        Assert.False(v.ValidateAllDigits("Visits", "1.5"))
        Assert.False(v.ValidateDecimalFormat("Amount", "1.2.3", 2))
        Assert.False(v.ValidateUniqueItem("Id", 5))
        Assert.False(v.ValidateDistinctValues("Sex", "X", "F", "M", "U"))
        ' Month 13 and day 45 cannot parse with the exact pattern, so this date fails.
        Assert.False(v.ValidateDateImport("Born", "2020-13-45", "yyyy-MM-dd"))
        Assert.True(v.ValidateDateImport("Born", "2020-02-03", "yyyy-MM-dd"))
        Assert.True(v.ValidateStringLengthEquality("State", "IL", 2))
        Assert.False(v.ValidateStringLengthEquality("State", "ILL", 2))
        Assert.True(v.HasErrors())
        ' Messages are separated by line breaks. Splitting on CRLF and LF with empty entries
        ' removed gives one element per message.
        Dim lines = v.GetMessage().Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal({"Line 2: Name is a required field.", "Zip cannot be the word null.", "Visits must be a whole number.",
                      "Amount has an additional decimal point.", "Id 5 has been specified.", "Sex must be equal to F, M or U.", "Born is invalid.", "State must be 2 characters long."}, lines)
        ' Clear drops the gathered messages, after which IsValid is true again.
        v.Clear()
        Assert.True(v.IsValid())
    End Sub

    <Fact>
    Public Sub LineItemValidation_ReportsAValueWhereNoneIsExpected()
        Dim v As New LineItemValidationCollection()
        v.LineNumber = 1
        ' The expected value is Nothing and the actual value is "Q", so a value present where none
        ' is expected fails and is recorded.
        Assert.False(v.ValidateEquality(Of String)("Middle", "Q", Nothing))
        Assert.True(v.HasErrors())
    End Sub

    <Fact>
    Public Sub CalendarExport_WritesIcsText()
        ' DTSTART and DTEND combine the stamp's date with each time of day: 2024-03-05 and 9:30
        ' give 20240305T093000. The attendee without a role is expected in the description as
        ' Organizer, and Jane after "Attendees :". The alarm set 15 minutes before becomes
        ' TRIGGER:-PT15M.
        Dim calendar As New ICSCalendar With {.CalEvent = New ICSEvent With {
            .DateTimeStamp = New Date(2024, 3, 5), .StartTime = New TimeSpan(9, 30, 0), .EndTime = New TimeSpan(10, 0, 0),
            .Summary = "Checkup", .Location = "Room 4",
            .Attendees = New List(Of ICSAttendee) From {New ICSAttendee With {.Name = "Dr Lee"}, New ICSAttendee With {.Name = "Jane", .Role = ICSAttendeeRole.RequiredAttendee}},
            .Alarm = New ICSAlarm With {.TriggerBeforeInMinutes = 15, .Description = "Reminder"}}}
        Dim ics = calendar.EmitText()
        ' Line endings are normalised before the prefix check. LF becomes CRLF and any resulting
        ' CR CR LF collapses back to CRLF, so the check passes whether the emitter writes LF, CRLF
        ' or a mix.
        Assert.StartsWith("BEGIN:VCALENDAR" & vbCrLf & "VERSION:2.0" & vbCrLf, ics.Replace(vbLf, vbCrLf).Replace(vbCr & vbCrLf, vbCrLf))
        Assert.Contains("DTSTART:20240305T093000", ics)
        Assert.Contains("DTEND:20240305T100000", ics)
        Assert.Contains("DESCRIPTION:Organizer: Dr Lee", ics)
        Assert.Contains("Attendees : Jane", ics)
        Assert.Contains("TRIGGER:-PT15M", ics)
        ' The ending is compared using Environment.NewLine, so the closing lines use the platform
        ' newline.
        Assert.EndsWith("END:VEVENT" & Environment.NewLine & "END:VCALENDAR" & Environment.NewLine, ics)
        ' An attendee with no name emits empty text.
        Assert.Equal("", New ICSAttendee().EmitText())
    End Sub

End Class
