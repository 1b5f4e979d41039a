Imports System.Runtime.CompilerServices
Imports System.Globalization
Imports System.Collections.ObjectModel
Imports System.Collections.Concurrent
Imports System.Threading
Imports System.Reflection
Imports System.Data

Public Module ExtensionMethods

#Region " String "


    ''' <summary>
    ''' Returns True or False if the Character lies in a valid range.
    ''' </summary>
    <Extension()> _
    Public Function IsValidStringChar(ByVal value As Char) As Boolean

        ' Only tab, LF, CR, U+0020..U+D7FF and U+E000..U+FFFD pass. Everything else fails, so
        ' both surrogate halves of an emoji return False.
        Select Case AscW(value)

            ' The current character is a valid in the range of U+0020 
            ' .. U+D7FF.
            Case &H20& To &HD7FF& 'U+D7FF

                Return True

                ' The current character is one of the following three
                ' valid characters: #x9 | #xA | #xD
            Case Is = &H9&
                Return True

            Case Is = &HA&
                Return True

            Case Is = &HD&
                Return True

                ' The current character is a valid in the range of U+E000 
                ' .. U+FFFD.
            Case &HE000& To &HFFFD& 'U+FFFD

                Return True
        End Select

        Return False
    End Function

    <Extension()>
    Public Function ToNullable(Of T As Structure)(ByVal str As String) As Nullable(Of T)
        ' Blank or whitespace-only text gives Nothing rather than a conversion error.
        If String.IsNullOrWhiteSpace(str) Then
            Return Nothing
        Else
            ' Parsing uses the current thread culture. Any conversion failure is swallowed, so
            ' unparseable text and blank text both come back as Nothing.
            Try
                Return New Nullable(Of T)(DirectCast(ComponentModel.TypeDescriptor.GetConverter(GetType(T)).ConvertFrom(str), T))
            Catch ex As Exception
                Return Nothing
            End Try
        End If
    End Function


    ''' <summary>
    ''' Removes all instances of a string from a given string. Non case-sensitive
    ''' </summary>
    <Extension()> _
    Public Function Remove(ByVal StringValue As String, ByVal StringValueToRemove As String) As String
        ' Null input returns Nothing here, while the array overload returns String.Empty.
        ' String.Replace matches case-sensitively and throws when the text to remove is empty.
        If StringValue Is Nothing Then Return Nothing

        Return StringValue.Replace(StringValueToRemove, String.Empty)
    End Function
    ''' <summary>
    ''' Removes all instances of an array of strings from a given string. Non case-sensitive
    ''' </summary>
    <Extension()> _
    Public Function Remove(ByVal StringValue As String, ByVal ParamArray StringValuesToRemove() As String) As String
        If StringValue Is Nothing Then Return String.Empty

        Dim ReturnValue As String = StringValue
        ' Removals run in array order on the already reduced text, so one removal can create a
        ' new match. Removing {"b", "ac"} from "abc" gives "ac" and then "".
        For Each item In StringValuesToRemove
            ReturnValue = ReturnValue.Replace(item, String.Empty)
        Next
        Return ReturnValue
    End Function
    ''' <summary>
    ''' Removes the first instance of the specified string from a given string. Non case-sensitive
    ''' </summary>
    <Extension()> _
    Public Function RemoveFirst(ByVal StringValue As String, ByVal StringValueToRemove As String) As String
        ' IndexOf(String) compares with the current culture. Null StringValue throws. Example:
        ' RemoveFirst("a-b-c", "-") gives "ab-c".
        Dim StartIndex As Integer = StringValue.IndexOf(StringValueToRemove)
        If StartIndex = -1 Then Return StringValue

        Return StringValue.Substring(0, StartIndex) & StringValue.Substring(StartIndex + StringValueToRemove.Length)
    End Function
    ''' <summary>
    ''' Removes the last instance of the specified string from a given string. Non case-sensitive
    ''' </summary>
    <Extension()> _
    Public Function RemoveLast(ByVal StringValue As String, ByVal StringValueToRemove As String) As String
        ' Example: RemoveLast("a-b-c", "-") gives "a-bc". Null StringValue throws.
        Dim StartIndex As Integer = StringValue.LastIndexOf(StringValueToRemove)
        If StartIndex = -1 Then Return StringValue

        Return StringValue.Substring(0, StartIndex) & StringValue.Substring(StartIndex + StringValueToRemove.Length)
    End Function
    ''' <summary>
    ''' Returns the last character of a given string
    ''' </summary>
    <Extension()> _
    Public Function LastCharacter(ByVal StringValue As String) As String
        ' The last character is taken from the trimmed text. "abc" gives "c", "abc  " gives
        ' "c", and an empty string throws.
        Return StringValue.Trim.Substring(StringValue.Trim.Length - 1)
    End Function
    ''' <summary>
    ''' Trims counting forwards
    ''' </summary>
    <Extension()> _
    Public Function TrimStart(ByVal StringValue As String, ByVal NumberOfCharactersToTrim As Integer) As String
        ' A count equal to the length gives "" through Substring, and a negative count throws.
        ' Example: TrimStart("abcdef", 2) gives "cdef".
        If NumberOfCharactersToTrim > StringValue.Length Then Return String.Empty

        Return StringValue.Substring(NumberOfCharactersToTrim)
    End Function
    ''' <summary>
    ''' Trims counting backwards
    ''' </summary>
    <Extension()> _
    Public Function TrimEnd(ByVal StringValue As String, ByVal NumberOfCharactersToTrim As Integer) As String
        ' Example: TrimEnd("abcdef", 2) gives "abcd". A negative count throws.
        If NumberOfCharactersToTrim > StringValue.Length Then Return String.Empty

        Return StringValue.Substring(0, StringValue.Length - NumberOfCharactersToTrim)
    End Function
    ''' <summary>
    ''' Returns the first instance of a string before the specified substring
    ''' </summary>
    <Extension()> _
    Public Function SubstringBeforeFirst(ByVal StringValue As String, ByVal StringToSearchFor As String) As String
        ' When the search text is absent, the whole input is returned, not "". Example:
        ' "a.b.c" with "." gives "a".
        Dim Index As Integer = StringValue.IndexOf(StringToSearchFor)
        If Index = -1 Then Return StringValue

        Return StringValue.Substring(0, Index)
    End Function
    ''' <summary>
    ''' Returns the last instance of a string before the specified substring
    ''' </summary>
    <Extension()> _
    Public Function SubstringBeforeLast(ByVal StringValue As String, ByVal StringToSearchFor As String) As String
        ' Example: "a.b.c" with "." gives "a.b". Absent search text returns the whole input.
        Dim Index As Integer = StringValue.LastIndexOf(StringToSearchFor)
        If Index = -1 Then Return StringValue

        Return StringValue.Substring(0, Index)
    End Function
    ''' <summary>
    ''' Returns the first instance of a string after the specified substring
    ''' </summary>
    <Extension()> _
    Public Function SubstringAfterFirst(ByVal StringValue As String, ByVal StringToSearchFor As String) As String
        ' Example: "a.b.c" with "." gives "b.c". Absent search text returns the whole input.
        Dim PositionOfStringToSearchFor As Integer = StringValue.IndexOf(StringToSearchFor)
        If PositionOfStringToSearchFor = -1 Then Return StringValue

        Return StringValue.Substring(PositionOfStringToSearchFor + StringToSearchFor.Length)
    End Function
    ''' <summary>
    ''' Returns the last instance of a string after the specified substring
    ''' </summary>
    <Extension()> _
    Public Function SubstringAfterLast(ByVal StringValue As String, ByVal StringToSearchFor As String) As String
        ' Example: "a.b.c" with "." gives "c". Absent search text returns the whole input.
        Dim PositionOfStringToSearchFor As Integer = StringValue.LastIndexOf(StringToSearchFor)
        If PositionOfStringToSearchFor = -1 Then Return StringValue

        Return StringValue.Substring(PositionOfStringToSearchFor + StringToSearchFor.Length)
    End Function
    ''' <summary>
    ''' Replaces the letter at the given position with the specified string
    ''' </summary>
    <Extension()> _
    Public Function Replace(ByVal StringValue As String, ByVal ReplaceStringValue As String, ByVal IndexValue As Integer) As String
        ' Overwrites as many characters as ReplaceStringValue has, so the length is unchanged.
        ' "abcdef" with "XY" at 2 gives "abXYef". Running past the end throws.
        Return StringValue.Substring(0, IndexValue) & ReplaceStringValue & StringValue.Substring(IndexValue + ReplaceStringValue.Length)
    End Function

    ''' <summary>
    ''' Adjusts a string to a given length. Given padChar if shorter, truncates if longer.
    ''' </summary>
    ''' <param name="Input"></param>
    ''' <param name="FinalLength"></param>
    ''' <param name="padChar"></param>
    ''' <returns></returns>
    <Extension()> _
    Public Function AdjustLength(ByVal Input As String, ByVal FinalLength As Integer, Optional padChar As Char = " "c) As String
        ' Null or empty input yields FinalLength pad characters. "abc" at 5 gives "abc  " and
        ' at 2 gives "ab". A negative FinalLength throws.
        If String.IsNullOrEmpty(Input) Then Return New String(padChar, FinalLength)
        If Input.Length = FinalLength Then Return Input
        If Input.Length > FinalLength Then Return Input.Substring(0, FinalLength)
        Return Input.PadRight(FinalLength, padChar)
    End Function

    ''' <summary>
    ''' Truncates a string if too long
    ''' </summary>
    ''' <param name="Input"></param>
    ''' <param name="MaxLength"></param>
    ''' <returns></returns>
    <Extension()> _
    Public Function LimitLength(ByVal Input As String, ByVal MaxLength As Integer) As String
        ' Nothing passes through as Nothing, not "".
        If String.IsNullOrEmpty(Input) Then Return Input
        If Input.Length > MaxLength Then Return Input.Substring(0, MaxLength)
        Return Input
    End Function

    ''' <summary>
    ''' Removes Invalid Hex Characters from a given string
    ''' </summary>
    <Extension()> _
    Public Function RemoveInvalidHexCharacters(ByRef Input As String) As String
        ' ByRef, so the caller's variable is also replaced with the filtered text. Null or
        ' empty input leaves the variable untouched but returns String.Empty.
        If String.IsNullOrEmpty(Input) Then Return String.Empty
        Input = New String((From value In Input Where IsValidStringChar(value)).ToArray)
        Return Input
    End Function

#End Region

#Region " Integer "

    ''' <summary>
    ''' If the current nullable value is null, uses the default. Otherwise, unwraps the value.
    ''' </summary>
    <Extension()> _
    Public Function ToIntOrDefault(ByVal Value As Integer?, ByVal DefaultValue As Integer) As Integer
        If Not Value.HasValue Then Return DefaultValue
        Return Value.Value
    End Function

#End Region

#Region " Double "

    ''' <summary>
    ''' Tests if the number is a real number.
    ''' </summary>
    <Extension()> _
    Public Function IsRealNumber(ByVal Value As Double) As Boolean
        If Double.IsNaN(Value) Then Return False
        If Double.IsInfinity(Value) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Checks if the value is a real and > 0.
    ''' </summary>
    ''' <param name="Value">Value to check.</param>
    ''' <returns>Status based on input.</returns>
    <Extension>
    Public Function IsPositiveRealNumber(ByVal Value As Double) As Boolean
        Return IsRealNumber(Value) AndAlso Value > 0
    End Function

    ''' <summary>
    ''' True if the value is not negative infinity, not NaN, and > 0.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function IsGreaterThanZero(ByVal value As Double) As Boolean
        ' Positive infinity returns True here, unlike IsPositiveRealNumber, which rejects it.
        If Double.IsNegativeInfinity(value) OrElse Double.IsNaN(value) Then Return False
        If value <= 0F Then Return False
        Return True
    End Function

#End Region

#Region " DateTime "

    <Extension()> _
    Public Function DayAtMidnight(ByVal Value As DateTime) As DateTime
        ' Same result as Value.Date. The Kind of Value is kept.
        Return Value.Subtract(Value.TimeOfDay)
    End Function

    ''' <summary>
    ''' Gets the last day of the given month
    ''' </summary>
    <Extension()> _
    Public Function GetLastDayOfMonth(ByVal Value As DateTime) As DateTime
        'Move the date of the given datetime to the first of that month
        Dim LastDayOfMonth As New DateTime(Value.Year, Value.Month, 1)
        'Add 1 Month to that new datetime setting it to the first of the following month
        LastDayOfMonth = LastDayOfMonth.AddMonths(1)
        'Subtract 1 day and you're left with the last day of the previous month.
        Return LastDayOfMonth.AddDays(-1)
    End Function

#End Region

#Region " TimeSpan "


    ''' <summary>
    ''' Returns the string value of a TimeSpan.
    ''' </summary>
    <Extension()> _
    Public Function StringValue(ByVal Value As TimeSpan) As String
        ' Fixed en-US short time, independent of thread culture. Days are dropped, so 14:30
        ' prints "2:30 PM" and 25 hours prints "1:00 AM". Negative spans throw.
        Dim ci As CultureInfo = CultureInfo.GetCultureInfo("en-US")
        Return String.Format(ci, "{0:t}", DateTime.MinValue.Add(Value))
    End Function

#End Region

#Region " General "

    ''' <summary>
    ''' Searches through a list to find the first instance of the object.
    ''' If not found or null, returns default type value.
    ''' </summary>
    ''' <param name="SourceIEnumerable"></param>
    ''' <param name="Condition"></param>
    ''' <returns></returns>
    <Extension()> _
    Public Function FirstOrDefaultOfType(Of T)(ByVal SourceIEnumerable As System.Collections.IEnumerable, ByVal Condition As Predicate(Of T)) As T
        ' Elements that are not a T, including Nothing, are skipped. For value types the
        ' default (e.g. 0) cannot be told apart from "not found". A null source throws.
        For Each SourceObject As Object In SourceIEnumerable
            If TypeOf SourceObject Is T Then
                If Condition(CType(SourceObject, T)) Then Return CType(SourceObject, T)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Checks if any objects in the list meet the passed condition.
    ''' </summary>
    <Extension()> _
    Public Function AnyOfType(Of T)(ByVal SourceIEnumerable As System.Collections.IEnumerable, ByVal Condition As Predicate(Of T)) As Boolean
        ' Elements that are not a T, including Nothing, are never passed to Condition.
        For Each SourceObject As Object In SourceIEnumerable
            If TypeOf SourceObject Is T Then
                If Condition(CType(SourceObject, T)) Then Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns a guaranteed to be safe (null free) IEnumerable sequence.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="source"></param>
    ''' <returns></returns>
    <Extension()> _
    Public Function AsSafeEnumerable(Of T)(source As IEnumerable(Of T)) As IEnumerable(Of T)
        ' Only the sequence reference is guarded. Elements are passed through unchanged and
        ' may still be Nothing.
        If source Is Nothing Then
            Return (New List(Of T)).AsEnumerable
        Else
            Return source.AsEnumerable
        End If
    End Function

    ''' <summary>
    ''' Returns a guaranteed to be safe (null free) IEnumerable sequence.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="source"></param>
    ''' <returns></returns>
    <Extension()> _
    Public Function AsSafeEnumerable(Of T)(source As IQueryable(Of T)) As IEnumerable(Of T)
        ' AsEnumerable moves later operators to in-memory LINQ to Objects instead of the query
        ' provider.
        If source Is Nothing Then
            Return (New List(Of T)).AsEnumerable
        Else
            Return source.AsEnumerable
        End If
    End Function

    ''' <summary>
    ''' Returns a guaranteed to be safe (null free) IQueryable sequence.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="source"></param>
    ''' <returns></returns>
    <Extension()> _
    Public Function AsSafeQueryable(Of T)(source As IEnumerable(Of T)) As IQueryable(Of T)
        ' Nothing becomes an in-memory queryable over an empty list.
        If source Is Nothing Then
            Return (New List(Of T)).AsQueryable
        Else
            Return source.AsQueryable
        End If
    End Function

    ''' <summary>
    ''' Returns a guaranteed to be safe (null free) IQueryable sequence.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="source"></param>
    ''' <returns></returns>
    <Extension()> _
    Public Function AsSafeQueryable(Of T)(source As IQueryable(Of T)) As IQueryable(Of T)
        If source Is Nothing Then
            Return (New List(Of T)).AsQueryable
        Else
            Return source.AsQueryable
        End If
    End Function

#Region " List(Of T) "

    ''' <summary>
    ''' Adds a given item to a list IF that item is in a non-duplicative state
    ''' Returns True if successful; False otherwise.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="DestinationList"></param>
    ''' <param name="Value"></param>
    ''' <returns></returns>
    <Extension()> _
    Public Function AddUniqueItem(Of T)(ByVal DestinationList As IList(Of T), ByVal Value As T) As Boolean
        ' Contains uses default equality and scans the whole list, so n additions cost O(n²).
        ' The check and the add are separate steps.
        If DestinationList.Contains(Value) Then Return False
        DestinationList.Add(Value)
        Return True
    End Function

    ''' <summary>
    ''' Adds a given item to a list IF that item is in a non-duplicative state
    ''' Returns True if successful; False otherwise.
    ''' </summary>
    <Extension()> _
    Public Function AddUnique(Of T)(ByVal DestinationList As List(Of T), ByVal Value As T) As Boolean
        If DestinationList.Contains(Value) Then Return False
        DestinationList.Add(Value)
        Return True
    End Function

    ''' <summary>
    ''' Returns true if item was found and removed
    ''' </summary>
    <Extension()> _
    Public Function RemoveWithFeedback(Of T)(ByVal DestinationList As IList(Of T), ByVal Value As T) As Boolean
        ' Remove drops only the first equal item, so duplicates remain.
        If DestinationList.Contains(Value) Then
            DestinationList.Remove(Value)
            Return True
        End If
        Return False
    End Function

#End Region

#End Region

#Region " Byte() "

    <Extension()> _
    Public Function ToStringValue(ByVal Bytes As Byte()) As String
        ' Appends each byte as decimal digits with no separator, so {1, 23} and {12, 3} both
        ' give "123". This is not a text decoding.
        Dim sb As New System.Text.StringBuilder(Bytes.Length)
        For Each item As Byte In Bytes
            sb.Append(item)
        Next item
        Return sb.ToString
    End Function

#End Region

#Region " Exception "

    ''' <summary>
    ''' Returns an exceptions full details as XAML
    ''' </summary>
    <Extension()> _
    Public Function FormatExceptionAsXAML(ByVal ex As Exception) As String
        ' The spacer holds i "..." at each level: 3 dots at depth 1, 6 at depth 2, 9 at
        ' depth 3.
        Dim sb As New System.Text.StringBuilder
        Dim i As Integer = 0
        Dim strSpacer As String = ""
        While ex IsNot Nothing
            strSpacer = ""
            For index As Integer = 1 To i
                strSpacer &= "..."
            Next
            If i > 0 Then
                sb.Append(vbCrLf & "********************** INNER EXCEPTION **********************" & vbCrLf & vbCrLf)
            End If

            sb.Append(strSpacer & "MESSAGE: ........ " & ex.Message.ToString & "<br />")
            sb.Append(strSpacer & "EXCEPTION TYPE: . " & ex.GetType.ToString & "<br />")
            sb.Append(strSpacer & "SOURCE: ......... " & If(ex.Source Is Nothing, "Unavailable", ex.Source) & "<br />")
            sb.Append(strSpacer & "TARGETSITE: ..... " & If(ex.TargetSite Is Nothing, "Unavailable", ex.TargetSite.Name) & "<br />")
            sb.Append(strSpacer & "STACKTRACE: ..... " & If(ex.StackTrace Is Nothing, "Unavailable", ex.StackTrace) & "<br />")
            ex = ex.InnerException
            i += 1
        End While
        Return sb.ToString
    End Function

#End Region

#Region " Enum "

    ''' <summary>
    ''' Gets the value attribute of an enum
    ''' </summary>
    <Extension()> _
    Public Function StringValue(ByVal Value As [Enum]) As String
        ' Value must be a single defined member. Combined flags or undefined numbers produce a
        ' name with no matching field, and "" is then returned. A member without the
        ' attribute returns "".
        Dim stringExp As String = String.Empty
        If Value Is Nothing Then Throw New ArgumentException("Null Value")
        ' Get Member Name
        Dim strName As String = Value.ToString()

        Dim fieldInfo As FieldInfo = Value.GetType().GetField(strName)
        If fieldInfo Is Nothing Then Return stringExp
        Dim attributes As Framework.Attributes.StringEnumValueAttribute() = CType(fieldInfo.GetCustomAttributes(GetType(Framework.Attributes.StringEnumValueAttribute), False), _
                                                                                  Framework.Attributes.StringEnumValueAttribute())

        If attributes IsNot Nothing AndAlso attributes.Length > 0 Then
            stringExp = attributes(0).Value
        End If
        Return stringExp
    End Function


#End Region

#Region " LINQ over IEnumerable "

    ''' <summary>
    ''' Similar to ToList().Select(Of new Type)
    ''' </summary>
    <Extension()> _
    Public Function ConvertAll(Of T, U)(ByVal Collection As IEnumerable(Of T), ByVal Converter As Converter(Of T, U)) As IEnumerable(Of U)
        ' Eager, unlike Select: the converter runs on every item before returning. A null
        ' Collection throws.
        Dim newList As New List(Of U)()
        For Each item As T In Collection
            newList.Add(Converter(item))
        Next item
        Return newList
    End Function

    <Extension()>
    Public Function ConvertAll(Of T, U)(ByVal Array As T(), ByVal Converter As Converter(Of T, U)) As U()
        ' Typing as IEnumerable(Of T) selects the other overload. Called on the array itself,
        ' ConvertAll would bind back to this method.
        Dim ieArr As IEnumerable(Of T) = Array
        Return ieArr.ConvertAll(Converter).ToArray()
    End Function


    ''' <summary>
    ''' Returns The Property name as a string.
    ''' </summary>
    <Extension()> _
    Public Function GetPropertyName(Of T)(ByVal Param As Linq.Expressions.Expression(Of T)) As String
        ' The body must be a MemberExpression. A value-type property returned as Object is
        ' wrapped in a Convert node, and the DirectCast then throws.
        Return DirectCast(Param.Body, Linq.Expressions.MemberExpression).Member.Name
    End Function

#End Region

#Region " IEnumerable to DataTable "

    <Extension()> _
    Public Function ToDataTable(Of T)(ByVal Source As IEnumerable(Of T)) As DataTable
        'This method could be created as an override of DirectCast
        'Then we could just do a CType or DirectCast and have
        'it handled automatically. Oh well, maybe another day

        Dim ReturnDataTable As New DataTable(GetType(T).Name)

        ' Columns follow public instance properties. A Nullable(Of X) property becomes a
        ' column of type X.
        Dim Info() As PropertyInfo = GetType(T).GetProperties

        'Create the Columns to store the values
        For Each pInfo In Info
            If Not ReturnDataTable.Columns.Contains(pInfo.Name) Then
                ReturnDataTable.Columns.Add(pInfo.Name, If(Nullable.GetUnderlyingType(pInfo.PropertyType), pInfo.PropertyType))
            End If
        Next

        'BeginLoadData improves performance in a case such as this
        ReturnDataTable.BeginLoadData()

        Using E As IEnumerator(Of T) = Source.GetEnumerator
            'Store all of the data for this row in value()
            Dim Values(ReturnDataTable.Columns.Count - 1) As Object
            ' The same Values array is reused for every row, because LoadDataRow copies the
            ' values into the new row.
            While E.MoveNext
                'Loop through the data adding it to Values()
                Dim i As Integer = 0
                ' Values are placed by position, so this enumeration must list properties in
                ' the same order used to build the columns.
                For Each pInfo In GetType(T).GetProperties
                    Values(i) = pInfo.GetValue(E.Current, Nothing)
                    i += 1
                Next

                ' True accepts changes, so loaded rows are Unchanged and GetChanges finds
                ' none. With no primary key, every call adds a row.
                ReturnDataTable.LoadDataRow(Values, True)
            End While
        End Using

        ' Constraints suspended by BeginLoadData are checked again here, and a violation
        ' throws.
        ReturnDataTable.EndLoadData()

        Return ReturnDataTable
    End Function

#End Region

#Region " Boolean "

    ''' <summary>
    ''' Toggles a boolean value 
    ''' </summary>
    <Extension()>
    Public Sub Toggle(ByRef BooleanValue As Boolean)
        BooleanValue = Not BooleanValue
    End Sub

#End Region

#Region " Array "

    ''' <summary>
    ''' Instantiates the generic type of S (S's generic type definition) closed over the given
    ''' type arguments, one per overload: Type, then Type1 and Type2.
    ''' </summary>
    <Extension()>
    Public Function CreateNewGeneric(Of S As Class, T As Type)(ByVal TypeSignature As S, ByVal Type As Type) As Object
        Return Activator.CreateInstance(GetType(S).GetGenericTypeDefinition.MakeGenericType(Type))
    End Function

    <Extension()>
    Public Function CreateNewGeneric(Of S As Class, T As Type, T1 As Type)(ByVal TypeSignature As S, ByVal Type As Type, Type1 As T1) As Object
        Return Activator.CreateInstance(GetType(S).GetGenericTypeDefinition.MakeGenericType({Type, Type1}))
    End Function

    <Extension()>
    Public Function CreateNewGeneric(Of S As Class, T As Type, T1 As Type, T2 As Type)(ByVal TypeSignature As S, ByVal Type As Type, Type1 As T1, Type2 As T2) As Object
        Return Activator.CreateInstance(GetType(S).GetGenericTypeDefinition.MakeGenericType({Type, Type1, Type2}))
    End Function

#End Region

#Region " Deep Clone "

    <Extension()>
    Public Function DeepClone(Of T)(a As T) As T
        ' The check uses the declared T, not the runtime type. A non-serializable T returns
        ' the same reference uncopied. A non-serializable member reached through the graph
        ' makes Serialize throw.
        If GetType(T).IsSerializable Then

            Using stream As IO.MemoryStream = New IO.MemoryStream()

                Dim formatter As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()

                formatter.Serialize(stream, a)
                ' Rewinds to the start, otherwise Deserialize would read from the end of the
                ' stream.
                stream.Position = 0
                Return DirectCast(formatter.Deserialize(stream), T)
            End Using

        Else
            Return a
        End If
    End Function

    <Extension()> _
    Public Function RestoreFromValue(Of T)(ByRef Target As T, ByVal Source As Object) As T
        For Each item In Reflection.FindProperties(GetType(T))
            item.SetValue(Target, Reflection.FindProperty(GetType(T), item.Name).GetValue(Source, Nothing), Nothing)
        Next
        Return Target
    End Function

#End Region

    <Extension()> _
    Public Function CollapseResponse(Of TRequest, TResponse)(requests As IEnumerable(Of TRequest), responses As IDictionary(Of TRequest, TResponse)) As List(Of TResponse)
        ' The output follows the order of requests, not dictionary order. Requests with no
        ' entry are skipped, and a repeated request repeats its response. Nothing for requests
        ' gives an empty list.
        If requests IsNot Nothing Then
            Dim ReturnCollection As New List(Of TResponse)
            For Each Item In requests
                If responses.ContainsKey(Item) Then
                    ReturnCollection.Add(responses.Item(Item))
                End If
            Next
            Return ReturnCollection
        End If
        Return New List(Of TResponse)
    End Function

    '        Remediation of sanity of multithreaded processing
    '        
    '        The distinction is requests that return nothing, and those that return a value.
    '        This distinction will be clear in the implementation.

    '        Design
    '        Break the work into batches
    '        Loop through the batches
    '        Execute the current batch
    '        Prime a countdown latch
    '        Close the countdown latch
    '        Continue to the next batch.
    '        Collapse the responses into a list
    <Extension()>
    Public Sub ParallelExecute(Of TRequest)(items As IEnumerable(Of TRequest), action As Action(Of TRequest))
        ' Nothing or an empty sequence does no work and raises no error.
        If items Is Nothing Then
            Exit Sub
        End If

        Dim collectionArray As TRequest() = items.ToArray()

        If Not collectionArray.Any() Then
            Exit Sub
        End If

        Dim responses As New ConcurrentDictionary(Of TRequest, Exception)
        Dim unkeyedFailures As New ConcurrentQueue(Of Exception)
        ' Batches run one after another, each waiting for all its items. 250 items run as
        ' 0-99, 100-199, then 200-249, so one slow item holds up its whole batch.
        Dim batchSize As Integer = 100

        For index As Integer = 0 To ((collectionArray.Length - 1) \ batchSize)

            Dim batchStart As Integer = (index * batchSize)
            Dim batchEnd As Integer = Math.Min((batchStart + batchSize) - 1,
                                               collectionArray.Length - 1)
            ' The count equals the items in this batch. Every work item signals in Finally, so
            ' Wait returns even when the action throws.
            Using cLatch As New CountdownEvent(batchEnd - batchStart + 1)
                For i As Integer = batchStart To batchEnd
                    ' Passing collectionArray(i) as the state argument avoids capturing the
                    ' loop variable i, which would change before the work item runs.
                    ThreadPool.QueueUserWorkItem(Sub(request As Object)
                                                     Try
                                                         action(DirectCast(request, TRequest))
                                                     Catch ex As Exception
                                                         Try
                                                             ' Failures are keyed by request, so equal requests
                                                             ' keep only the first failure. A Nothing request
                                                             ' makes TryAdd throw, and the Catch then queues
                                                             ' that failure separately.
                                                             responses.TryAdd(DirectCast(request, TRequest),
                                                                              ex)
                                                         Catch
                                                             unkeyedFailures.Enqueue(ex)
                                                         End Try
                                                     Finally
                                                         cLatch.Signal()
                                                     End Try
                                                 End Sub, collectionArray(i))
                Next
                cLatch.Wait()
            End Using
        Next
        ' Raised only after every batch has finished, so a failure never stops later batches.
        ' Inner exceptions follow input order, with failures of Nothing requests last.
        If responses.Any() OrElse Not unkeyedFailures.IsEmpty Then
            Throw New AggregateException(collectionArray.Where(Function(r) r IsNot Nothing).CollapseResponse(responses).Concat(unkeyedFailures))
        End If
    End Sub

    <Extension()>
    Public Function ParallelExecute(Of TRequest, TResponse)(items As IEnumerable(Of TRequest), action As Func(Of TRequest, TResponse)) As List(Of TResponse)
        ' Nothing or an empty sequence gives an empty list.
        If items Is Nothing Then
            Return New List(Of TResponse)
        End If

        ' Results are keyed by request. Equal requests keep one result, which is repeated for
        ' each occurrence in the output.
        Dim responses As New ConcurrentDictionary(Of TRequest, TResponse)
        Dim collectionArray As List(Of TRequest) = items.ToList()
        If collectionArray.Any() Then
            ' If any action throws, the AggregateException propagates and no results are
            ' returned, even for items that succeeded.
            collectionArray.ParallelExecute(
                               Sub(request)
                                   responses.TryAdd(
                                       request,
                                       action(request))
                               End Sub)
        End If

        ' The order matches the input, not completion order.
        Return collectionArray.CollapseResponse(responses)
    End Function


End Module

Namespace ExtentionMethods
    ''' <summary>
    ''' A separate namespace, so TryClear is available only where
    ''' Tormevo.Framework.ExtentionMethods is imported.
    ''' </summary>
    Public Module NamespacedExtensionMethods

#Region " List Extensions "

        ''' <summary>
        ''' Helper to clear a list that may possible either be null or contain items in it.
        ''' </summary>
        ''' <typeparam name="T"></typeparam>
        ''' <param name="SourceIList"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Runtime.CompilerServices.Extension()>
        Public Function TryClear(Of T)(ByVal SourceIList As IList(Of T)) As IList(Of T)
            ' Nothing is returned as Nothing. Otherwise the same list is returned, emptied, for
            ' chaining.
            If SourceIList IsNot Nothing Then
                SourceIList.Clear()
            End If

            Return SourceIList
        End Function

#End Region


    End Module
End Namespace
