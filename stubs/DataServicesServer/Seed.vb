Imports System.Globalization
Imports System.Reflection

''' <summary>
''' Stand-in for the rows a new state database starts with: at start the store is filled from a data
''' file shipped beside the server (SeedData.xml). Each element is one row, named by its type under
''' Tormevo.Model (e.g. "Clinic", "Lookup.NavModule"), each attribute one of its properties. A property
''' that holds a saved record (or code-table row) takes that record's ID; a list of saved records takes their IDs, apart by
''' spaces, or "*" for every row of that type saved before it.
''' </summary>
Friend Module Seed

    Friend Sub Load(FileName As String)
        If Not File.Exists(FileName) Then Return
        Dim model As Assembly = GetType(ModelBase).Assembly
        For Each element As XElement In XDocument.Load(FileName).Root.Elements()
            Dim rowType As Type = model.GetType("Tormevo.Model." & element.Name.LocalName, True)
            Dim row As Object = Activator.CreateInstance(rowType)
            For Each attribute As XAttribute In element.Attributes()
                Dim prop As PropertyInfo = rowType.GetProperty(attribute.Name.LocalName)
                If prop Is Nothing Then Throw New InvalidDataException(rowType.Name & " has no " & attribute.Name.LocalName & " (" & FileName & ")")
                prop.SetValue(row, Value(prop.PropertyType, attribute.Value))
            Next
            ' A holiday has no ID: it is kept in the store's holiday list.
            If TypeOf row Is Holiday Then
                Holidays.Add(DirectCast(row, Holiday))
            ElseIf TypeOf row Is Lookup.LookupBase Then
                TableMethod(rowType, "Keep").Invoke(Nothing, {row}) ' a code-table row keeps its ID, 0 too
            Else
                TableMethod(rowType, "Save").Invoke(Nothing, {row})
            End If
        Next
    End Sub

    ''' <summary>A shared method of the store's table of that row type (Table or LookupTable).</summary>
    Private Function TableMethod(RowType As Type, Name As String) As MethodInfo
        Dim table As Type = If(GetType(Lookup.LookupBase).IsAssignableFrom(RowType), GetType(LookupTable(Of )), GetType(Table(Of )))
        Return table.MakeGenericType(RowType).GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Static)
    End Function

    Private Function Value(Target As Type, Text As String) As Object
        Dim underlying As Type = If(Nullable.GetUnderlyingType(Target), Target)
        If GetType(ModelBase).IsAssignableFrom(underlying) Then Return TableMethod(underlying, "Find").Invoke(Nothing, {Integer.Parse(Text, CultureInfo.InvariantCulture)})
        If underlying.IsGenericType AndAlso underlying.GetGenericTypeDefinition() Is GetType(List(Of )) Then
            Dim item As Type = underlying.GetGenericArguments()(0)
            Dim list As IList = CType(Activator.CreateInstance(underlying), IList)
            If Text = "*" Then
                For Each row In CType(TableMethod(item, "All").Invoke(Nothing, Nothing), IEnumerable)
                    list.Add(row)
                Next
            Else
                For Each part In Text.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                    list.Add(Value(item, part))
                Next
            End If
            Return list
        End If
        If underlying.IsEnum Then Return [Enum].Parse(underlying, Text)
        Return Convert.ChangeType(Text, underlying, CultureInfo.InvariantCulture)
    End Function

End Module
