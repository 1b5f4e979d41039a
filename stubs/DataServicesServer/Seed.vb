Imports System.Globalization
Imports System.Reflection

''' <summary>
''' Stand-in for the rows a new state database starts with: at start the store is filled from a data
''' file shipped beside the server (SeedData.xml). Each element is one row, named by its type under
''' Tormevo.Model (e.g. "Clinic", "Lookup.NavModule"), each attribute one of its properties. A property
''' that holds a saved record (or code-table row) takes that record's ID; a list of saved records takes their IDs, apart by
''' spaces, or "*" for every row of that type saved before it. A child element is an item of the row's list of
''' its type (e.g. the food instrument types of a VendorRiskAnalysisFISetting), its attributes set the same way.
''' </summary>
Friend Module Seed

    Friend Sub Load(FileName As String)
        If Not File.Exists(FileName) Then Return
        Dim model As Assembly = GetType(ModelBase).Assembly
        For Each element As XElement In XDocument.Load(FileName).Root.Elements()
            Dim rowType As Type = model.GetType("Tormevo.Model." & element.Name.LocalName, True)
            Dim row As Object = Fill(Activator.CreateInstance(rowType), element, FileName)
            For Each child As XElement In element.Elements()
                Dim list As PropertyInfo = rowType.GetProperties().Single(Function(p) p.PropertyType.IsGenericType AndAlso p.PropertyType.GetGenericArguments()(0).Name = child.Name.LocalName)
                CType(list.GetValue(row), IList).Add(Fill(Activator.CreateInstance(list.PropertyType.GetGenericArguments()(0)), child, FileName))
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

    ''' <summary>Sets each attribute of the element on the row's property of that name; returns the row.</summary>
    Private Function Fill(Row As Object, Element As XElement, FileName As String) As Object
        For Each attribute As XAttribute In Element.Attributes()
            Dim prop As PropertyInfo = Row.GetType().GetProperty(attribute.Name.LocalName)
            If prop Is Nothing Then Throw New InvalidDataException(Row.GetType().Name & " has no " & attribute.Name.LocalName & " (" & FileName & ")")
            prop.SetValue(Row, Value(prop.PropertyType, attribute.Value))
        Next
        Return Row
    End Function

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
