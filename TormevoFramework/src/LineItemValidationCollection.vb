''' <summary>
''' Collects validation messages for numbered rows, such as lines of an imported file. A caller sets
''' LineNumber for each row and then calls the Validate methods. Each Validate method returns a
''' Boolean and, on failure, files its message under the current LineNumber through
''' AddValidationError. GetMessage then renders all messages in ascending line order. Several
''' validators are built from others (ValidateStringImport, ValidateAllDigits, ValidateWholeNumber).
''' The values tracked for uniqueness persist across rows until Clear is called.
''' </summary>
Public Class LineItemValidationCollection
    ''' <summary>
    ''' This is the key under which every new message is filed, so it must be set before a row's
    ''' checks run.
    ''' </summary>
    Public Property LineNumber As Integer
    ''' <summary>
    ''' There is one StringBuilder per line number, and it stays Nothing until the first error.
    ''' Sorting by key is what makes GetMessage list lines in ascending order.
    ''' </summary>
    Private Property Errors As SortedList(Of Integer, System.Text.StringBuilder)
    ''' <summary>
    ''' Maps a field name to a HashSet of the values already seen, stored as Object because each
    ''' field may use a different element type. The sets are not keyed by line, so duplicates are
    ''' found across all rows.
    ''' </summary>
    Private Property UniqueItems As SortedList(Of String, Object)

#Region "Validation"

    Public Sub Clear()
        ' Nothing assigns 0 to the Integer. Both collections are rebuilt lazily by the next add,
        ' so IsValid is True again after Clear.
        LineNumber = Nothing
        Errors = Nothing
        UniqueItems = Nothing
    End Sub

    Public Function IsValid() As Boolean
        Return Errors Is Nothing OrElse Errors.Count < 1
    End Function

    Public Function HasErrors() As Boolean
        Return Errors IsNot Nothing AndAlso Errors.Count > 0
    End Function

    Public Sub AddValidationError(Message As String)
        ' The list and the line's builder are created on first use, so repeated errors on one line
        ' share a single builder.
        Errors = If(Errors, New SortedList(Of Integer, System.Text.StringBuilder))
        If Not Errors.ContainsKey(LineNumber) Then
            Errors.Add(LineNumber, New System.Text.StringBuilder)
        End If
        ' AppendLine ends every message with a newline, which GetMessage relies on to separate
        ' entries.
        Errors.Item(LineNumber).AppendLine(Message)
    End Sub

    Public Sub AddValidationError(FieldName As String, Message As String)
        AddValidationError(String.Format("{0} {1}", FieldName, Message))
    End Sub

    Public Function AddUniqueItem(Of Item)(FieldName As String, Value As Item) As Boolean
        Try
            UniqueItems = If(UniqueItems, New SortedList(Of String, Object))
            If Not UniqueItems.ContainsKey(FieldName) Then
                UniqueItems.Add(FieldName, New HashSet(Of Item))
            End If
            ' If FieldName was first used with a different Item type, this cast throws and the
            ' Catch returns False, the same result as a duplicate.
            Dim unique = CType(UniqueItems.Item(FieldName), HashSet(Of Item))
            If Not unique.Contains(Value) Then
                unique.Add(Value)
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function

    Public Function GetMessage() As String
        Dim message As New System.Text.StringBuilder
        If HasErrors() Then
            For Each LineItem As KeyValuePair(Of Integer, System.Text.StringBuilder) In Errors
                message.Append(String.Format("Line {0}: ", LineItem.Key))
                message.Append(LineItem.Value)
            Next
        End If
        Return message.ToString()
    End Function

    Public Function ValidateAllDigits(FieldName As String, Value As String) As Boolean
        ' Passes DecimalDigits 0 with strict mode, so "007" passes while "7.0" fails as "must be a
        ' whole number." and " 7" fails as "has missing digits.".
        Return ValidateWholeNumber(FieldName, Value, 0, True)
    End Function

    Public Function ValidateDecimalFormat(FieldName As String, Value As String, Optional DecimalDigits As Integer? = Nothing, Optional UseStrict As Boolean = False) As Boolean
        Try
            'Initialization
            Dim amount As String = If(UseStrict, Value, Value.Trim())
            ' A missing DecimalDigits becomes 0. This value only decides whether a point may
            ' appear: 1 or more allows one point with any number of digits after it.
            Dim decimalPoints = DecimalDigits.GetValueOrDefault()
            'Validation
            Dim decimalFound = False
            For Each digit In amount
                If digit = "." Then
                    If decimalPoints < 1 Then
                        AddValidationError(FieldName, "must be a whole number.")
                        Return False
                    ElseIf decimalFound Then
                        AddValidationError(FieldName, "has an additional decimal point.")
                        Return False
                    End If
                    decimalFound = True
                ElseIf digit < "0" Or digit > "9" Then
                    AddValidationError(FieldName, "has missing digits.")
                    Return False
                End If
            Next
            Return True
        Catch
            ' A Nothing Value reaches here, because Trim or the For Each over it throws.
            AddValidationError(FieldName, "is invalid.")
            Return False
        End Try
    End Function

    Public Function ValidateDateImport(FieldName As String, Value As String, Optional DateFormat As String = Nothing) As Boolean
        Try
            Dim dateValue As Date = Nothing
            If String.IsNullOrWhiteSpace(DateFormat) Then
                ' Without a format, the implicit String-to-Date conversion throws on text it
                ' cannot read, which the Catch reports.
                dateValue = Value.Trim()
            Else
                DateTime.TryParseExact(Value.Trim, DateFormat, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.AssumeUniversal, dateValue)
            End If
            ' TryParseExact leaves MinValue on failure, so this single test covers both a failed
            ' parse and a real date equal to MinValue.
            If dateValue = Date.MinValue Then
                AddValidationError(FieldName, "is invalid.")
                Return False
            Else
                Return True
            End If
        Catch
            AddValidationError(FieldName, "is invalid.")
            Return False
        End Try
    End Function

    Public Function ValidateDistinctValues(FieldName As String, Value As String, ParamArray ValidValues() As String) As Boolean
        ' With no allowed values, only Nothing, empty or whitespace passes.
        If ValidValues Is Nothing OrElse ValidValues.Count() = 0 Then
            If Not String.IsNullOrWhiteSpace(Value) Then
                AddValidationError(FieldName, "must be blank.")
                Return False
            Else
                Return True
            End If
        ElseIf ValidValues.Count() = 1 Then
            Return ValidateEquality(FieldName, Value, ValidValues(0))
        Else
            If Not ValidValues.Contains(Value) Then
                ' The last ", " is swapped for " or ": "A", "B", "C" becomes "A, B or C", and "A",
                ' "B" becomes "A or B". Matching is exact and case-sensitive.
                Dim expected = String.Join(", ", ValidValues)
                Dim lastComma = expected.LastIndexOf(", ")
                AddValidationError(FieldName, String.Format("must be equal to {0}.", expected.Remove(lastComma, 2).Insert(lastComma, " or ")))
                Return False
            Else
                Return True
            End If
        End If
    End Function

    Public Function ValidateEquality(Of Item)(FieldName As String, Value As Item, ExpectedValue As Item) As Boolean
        Try
            ' Object.Equals treats two Nothing values as equal. If ExpectedValue is Nothing while
            ' Value is not, ToString throws and the generic message is used instead.
            If Not Object.Equals(Value, ExpectedValue) Then
                AddValidationError(FieldName, String.Format("must be equal to {0}.", ExpectedValue.ToString()))
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            AddValidationError(FieldName, "must be equal to the expected value.")
            Return False
        End Try
    End Function

    Public Function ValidateInequality(Of Item)(FieldName As String, Value As Item, ExpectedValue As Item) As Boolean
        Try
            ' When both values are Nothing they are equal, so ExpectedValue.ToString throws and
            ' the Catch adds "cannot be the excluded value.".
            If Object.Equals(Value, ExpectedValue) Then
                AddValidationError(FieldName, String.Format("cannot be {0}.", ExpectedValue.ToString()))
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            AddValidationError(FieldName, "cannot be the excluded value.")
            Return False
        End Try
    End Function

    Public Function ValidateString(FieldName As String, Value As String) As Boolean
        If String.IsNullOrWhiteSpace(Value) Then
            AddValidationError(FieldName, "is a required field.")
            Return False
        Else
            Return True
        End If
    End Function

    Public Function ValidateStringWordNull(FieldName As String, Value As String) As Boolean
        ' The test ignores case and surrounding spaces, so " null " fails while "Nullable" passes.
        If Value IsNot Nothing AndAlso Value.Trim.ToUpperInvariant = "NULL" Then
            AddValidationError(FieldName, "cannot be the word null.")
            Return False
        Else
            Return True
        End If
    End Function

    Public Function ValidateStringImport(FieldName As String, Value As String, Optional ExpectedLength As Integer? = Nothing) As Boolean
        ' AndAlso stops at the first failure, so each call adds at most one message.
        ' ValidateString runs first, which ensures Value is not Nothing before the later checks
        ' call Trim. A length of 0 or less skips the length check.
        If ExpectedLength.HasValue AndAlso ExpectedLength.Value > 0 Then
            Return (
                ValidateString(FieldName, Value) AndAlso
                ValidateStringLength(FieldName, Value, ExpectedLength) AndAlso
                ValidateStringWordNull(FieldName, Value)
            )
        Else
            Return (
                ValidateString(FieldName, Value) AndAlso
                ValidateStringWordNull(FieldName, Value)
            )
        End If
    End Function

    Public Function ValidateMaximumStringLength(FieldName As String, Value As String, Optional ExpectedLength As Integer? = Nothing) As Boolean
        ' Value must not be Nothing when a positive limit is given. With a limit of 5, " abcdef "
        ' trims to 6 characters and fails.
        If Not ExpectedLength Is Nothing AndAlso ExpectedLength > 0 AndAlso Value.Trim.Length > ExpectedLength Then
            AddValidationError(FieldName, String.Format("must be less than or equal to {0} characters long.", ExpectedLength.ToString()))
            Return False
        Else
            Return True
        End If
    End Function

    Public Function ValidateStringLength(FieldName As String, Value As String, Optional ExpectedLength As Integer? = Nothing) As Boolean
        ' Requires an exact trimmed length and uses the same test and message as
        ' ValidateStringLengthEquality.
        If Not ExpectedLength Is Nothing AndAlso ExpectedLength > 0 AndAlso Value.Trim.Length <> ExpectedLength Then
            AddValidationError(FieldName, String.Format("must be {0} characters long.", ExpectedLength.ToString()))
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' This fails when the trimmed length differs from ExpectedLength.
    ''' </summary>
    Public Function ValidateStringLengthEquality(FieldName As String, Value As String, Optional ExpectedLength As Integer? = Nothing) As Boolean
        If Not ExpectedLength Is Nothing AndAlso ExpectedLength > 0 AndAlso Value.Trim.Length <> ExpectedLength Then
            AddValidationError(FieldName, String.Format("must be {0} characters long.", ExpectedLength.ToString()))
            Return False
        Else
            Return True
        End If
    End Function

    Public Function ValidateSuffixEquality(FieldName As String, Value As String, ExpectedValue As String) As Boolean
        ' A Nothing Value passes. EndsWith here is case-sensitive and uses the current culture.
        If Value IsNot Nothing AndAlso Not Value.EndsWith(ExpectedValue) Then
            AddValidationError(FieldName, "must end with " & ExpectedValue & ".")
            Return False
        Else
            Return True
        End If
    End Function

    Public Function ValidateUniqueItem(Of Item)(FieldName As String, Value As Item) As Boolean
        ' When Value is Nothing, its ToString throws on a repeat, so the fallback message is used.
        ' A type-mismatch failure in AddUniqueItem is also reported as a duplicate.
        If Not AddUniqueItem(FieldName, Value) Then
            Try
                AddValidationError(FieldName, String.Format("{0} has been specified.", Value.ToString()))
            Catch
                AddValidationError(FieldName, "value has been specified.")
            End Try
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' The format check runs first, so the conversion only sees digits and at most one point. A failed
    ''' format check has already added its message. "12.00" passes as whole when DecimalDigits
    ''' is at least 1, "12.5" fails, and an empty string passes the format check but fails in
    ''' the conversion as "is invalid.".
    ''' </summary>
    Public Function ValidateWholeNumber(FieldName As String, Value As String, Optional DecimalDigits As Integer? = Nothing, Optional UseStrict As Boolean = False) As Boolean
        Try
            If ValidateDecimalFormat(FieldName, Value, DecimalDigits, UseStrict) Then
                ' The invariant culture makes "." the separator, matching the format check. A run
                ' of 30 digits passes the format check but overflows Decimal, and the Catch
                ' reports it as "is invalid.".
                Dim wholeNumber = Decimal.Parse(Value, Globalization.CultureInfo.InvariantCulture)
                If Math.Floor(wholeNumber) <> wholeNumber Then
                    AddValidationError(FieldName, "must be a whole number.")
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If
        Catch
            AddValidationError(FieldName, "is invalid.")
            Return False
        End Try
    End Function

#End Region

End Class
