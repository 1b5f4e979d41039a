' Formats and validates US-style values through shared functions on the US class, which cannot be
' instantiated: currency and plain numbers, phone numbers, area codes, ZIP codes, SSNs, e-mail
' addresses, URLs, postal addresses and personal names. Phone formatting goes through one private
' routine that picks a layout from the digit count of the cleaned input, and the public overloads
' differ only in whether its FormatException reaches the caller. Most validators clean the input
' and then match a regular expression, and several return True for empty input. AddressFormat
' either parses one address string or takes separate parts. Its output properties call
' US.FormatZipCode, so the stored ZIP must hold 5 or 9 digits when they are read.
Imports System.Text.RegularExpressions

Namespace Formatting
	Public NotInheritable Class US
		Private Sub New()
		End Sub

#Region "Numbers"
		''' <summary>
		''' Scale -1 lets the regional settings choose the decimal places. The arguments ask for a
		''' leading zero, a minus sign rather than parentheses, and digit grouping. Any conversion
		''' failure, such as non-numeric text, yields Nothing instead of an exception.
		''' </summary>
		Public Shared Function FormatCurrency(Number As Object, Optional Scale As Integer = -1) As String
			Try
				Return Strings.FormatCurrency(Number, Scale, TriState.True, TriState.False, TriState.True)
			Catch ex As System.Exception
				Return Nothing
			End Try
		End Function

		''' <summary>
		''' Null or empty input comes back as given. The removal list drops both the hyphen and the
		''' parentheses, so neither style of negative marker survives.
		''' </summary>
		Public Shared Function UnformatCurrency(Number As String) As String
			If Not String.IsNullOrEmpty(Number) Then Number = Number.Remove("-", " ", "(", ")", ",", "$")
			Return Number
		End Function

		''' <summary>
		''' This matches FormatCurrency except that it adds no currency symbol and turns digit
		''' grouping off, so 1234.5 with Scale 2 gives "1234.50" rather than "1,234.50".
		''' </summary>
		Public Shared Function FormatNumber(Number As Object, Optional Scale As Integer = -1) As String
			Try
				Return Strings.FormatNumber(Number, Scale, TriState.True, TriState.False, TriState.False)
			Catch ex As System.Exception
				Return Nothing
			End Try
		End Function

		Public Shared Function UnformatNumber(Number As String) As String
			If Not String.IsNullOrEmpty(Number) Then Number = Number.Remove("-", " ", "(", ")", ",", "$")
			Return Number
		End Function

		''' <summary>
		''' Shared by every FormatPhoneNumber overload and by FormatPhone. It returns String.Empty
		''' for empty input and throws FormatException for anything it cannot lay out.
		''' </summary>
		Private Shared Function _FormatPhoneNumber(PhoneNumber As String) As String
			If String.IsNullOrEmpty(PhoneNumber) Then Return String.Empty

			PhoneNumber = PhoneNumber.Remove("-", " ", "(", ")", ".", "ex", "x")
			Dim RestrictedAreaCodes As String() = {"0", "1", "911", "411"}
			Dim p As Long
			' After the separators are removed, the rest must parse as a Long, which rejects
			' letters left over from an extension marker. The longest accepted input, 16 digits,
			' fits easily in a Long.
			If Not Long.TryParse(PhoneNumber, p) Then Throw New FormatException(String.Format("Phone number {0} contains invalid characters.", PhoneNumber))
			Select Case PhoneNumber.Length
				' Example: "867.5309" becomes "8675309" and then "867-5309".
				Case 7 'Since there is no area code, we can't use it to strip off an extention.
					PhoneNumber = String.Format("{0}-{1}", PhoneNumber.Substring(0, 3), PhoneNumber.Substring(3))

				Case 10
					' Example: "312 555 1234" becomes "(312) 555-1234".
					PhoneNumber = String.Format("({0}) {1}-{2}", PhoneNumber.Substring(0, 3), PhoneNumber.Substring(3, 3), PhoneNumber.Substring(6))

				' The first ten digits are treated as the number and any remaining digits as the
				' extension, so "3125551234 x22" gives "(312) 555-1234 x22".
				Case 11, 12, 13, 14, 15, 16
					' This check runs only for 11 to 16 digits, so a ten-digit number starting
					' with 1 is accepted above. Because "1" is in the list, an 11-digit number
					' with a leading 1 is rejected here rather than split into a number and an
					' extension.
					If RestrictedAreaCodes.Any(Function(AreaCode As String) PhoneNumber.StartsWith(AreaCode)) Then Throw New FormatException(String.Format("Phone number {0} contains an invalid area code.", PhoneNumber))
					PhoneNumber = String.Format("({0}) {1}-{2} x{3}", PhoneNumber.Substring(0, 3), PhoneNumber.Substring(3, 3), PhoneNumber.Substring(6, 4), PhoneNumber.Substring(10))

				Case Else
					Throw New FormatException("Could not recognize phone number.")
			End Select

			Return PhoneNumber
		End Function

		''' <summary>
		''' This wrapper never throws. Any input that the private routine rejects is returned
		''' unchanged, so callers cannot tell formatted output from the original text.
		''' </summary>
		Public Shared Function FormatPhone(PhoneNumber As String) As String
			Try
				Return _FormatPhoneNumber(PhoneNumber)
			Catch
				Return PhoneNumber
			End Try
		End Function

		''' <summary>
		''' Unlike FormatPhone, this lets the FormatException from the private routine reach the
		''' caller.
		''' </summary>
		Public Overloads Shared Function FormatPhoneNumber(PhoneNumber As String) As String
			Return _FormatPhoneNumber(PhoneNumber)
		End Function

		Public Shared Function UnformatPhoneNumber(PhoneNumber As String) As String
			If Not String.IsNullOrEmpty(PhoneNumber) Then PhoneNumber = PhoneNumber.Remove("-", " ", "(", ")", ".", "x", "ex")
			Return PhoneNumber
		End Function

		''' <summary>
		''' The area code and number are joined before the digits are counted, so "312" and
		''' "555-1234" make ten digits and format as "(312) 555-1234".
		''' </summary>
		Public Overloads Shared Function FormatPhoneNumber(AreaCode As String, PhoneNumber As String) As String
			If String.IsNullOrEmpty(AreaCode) Then
				Return FormatPhoneNumber(PhoneNumber)
			Else
				Return _FormatPhoneNumber(AreaCode & PhoneNumber)
			End If
		End Function

		''' <summary>
		''' The extension is appended after formatting with " x". If the joined digits already run
		''' past ten, the output carries two extension parts, because the private routine adds its
		''' own.
		''' </summary>
		Public Overloads Shared Function FormatPhoneNumber(AreaCode As String, PhoneNumber As String, Extension As String) As String
			If String.IsNullOrEmpty(AreaCode) Then
				If String.IsNullOrEmpty(Extension) Then
					Return FormatPhoneNumber(PhoneNumber)
				Else
					Return FormatPhoneNumber(PhoneNumber) & " x" & Extension
				End If
			Else
				Dim result As String = _FormatPhoneNumber(AreaCode & PhoneNumber)
				If Not String.IsNullOrEmpty(Extension) Then result &= " x" & Extension
				Return result
			End If
		End Function

		''' <summary>
		''' Only a cleaned length of exactly ten digits can pass, and the first three digits must
		''' also pass ValidateAreaCode. With ten digits, the regex must use its optional area-code
		''' group, so both the area code and the exchange must begin with 2 to 9. For example,
		''' "3125551234" passes, but "3121551234" fails because its exchange starts with 1.
		''' </summary>
		Public Shared Function ValidatePhoneNumber(PhoneNumber As String) As Boolean
			Dim RemovedCharacters As String() = {"-", " ", "(", ")", ".", "x", "ex"}
			Dim NumberToCheck = PhoneNumber.Remove(RemovedCharacters).Trim

			If NumberToCheck.Length <> 10 Then Return False

			If NumberToCheck.Length > 7 Then
				If Not ValidateAreaCode(NumberToCheck.Substring(0, 3)) Then Return False
			End If

			Dim expr As New Regex("^((\([2-9][0-9]{2}\)?)|([2-9][0-9]{2}))*([\s-./]?)([2-9][0-9]{2})([\s-./]?)([0-9]{4})$")
			Return expr.IsMatch(NumberToCheck)
		End Function

		''' <summary>
		''' This is the same ten-digit regex test as ValidatePhoneNumber without the
		''' ValidateAreaCode step, so an area code such as 911, which fits the regex digit pattern,
		''' passes here but not there.
		''' </summary>
		Public Overloads Shared Function ValidatePhoneNumberFormat(PhoneNumber As String) As Boolean
			Dim RemovedCharacters As String() = {"-", " ", "(", ")", ".", "x", "ex"}
			Dim NumberToCheck = PhoneNumber.Remove(RemovedCharacters).Trim

			If NumberToCheck.Length <> 10 Then Return False

			Dim expr As New Regex("^((\([2-9][0-9]{2}\)?)|([2-9][0-9]{2}))*([\s-./]?)([2-9][0-9]{2})([\s-./]?)([0-9]{4})$")
			Return expr.IsMatch(NumberToCheck)
		End Function

		''' <summary>
		''' Substring(0, 3) throws ArgumentOutOfRangeException when fewer than three characters
		''' remain after cleaning.
		''' </summary>
		Public Overloads Shared Function ValidateAreaCodeFormat(PhoneNumber As String) As Boolean
			Dim RemovedCharacters As String() = {"-", " ", "(", ")", ".", "x", "ex"}
			Dim NumberToCheck = PhoneNumber.Remove(RemovedCharacters).Trim

			Return ValidateAreaCode(NumberToCheck.Substring(0, 3))
		End Function

		''' <summary>
		''' Blank parts throw ArgumentException rather than returning False. Otherwise the two parts
		''' are joined and checked as one ten-digit number.
		''' </summary>
		Public Shared Function ValidatePhoneNumber(AreaCode As String, PhoneNumber As String) As Boolean
			If String.IsNullOrEmpty(AreaCode) Then Throw New ArgumentException("Area Code cannot be blank.")
			If String.IsNullOrEmpty(PhoneNumber) Then Throw New ArgumentException("PhoneNumber cannot be blank.")
			Return ValidatePhoneNumber(AreaCode & PhoneNumber)
		End Function

		''' <summary>
		''' All non-digits are stripped first, so "(312)" is tested as "312". The lookaheads before
		''' ^ reject codes that start with 0 or 1 or equal one of the listed codes. Without the
		''' Multiline option, ^ matches only at the start, so the lookaheads are tested only at
		''' position 0. The anchors then require exactly three digits, so "1-800" fails twice over:
		''' it becomes "1800", which starts with 1 and has four digits.
		''' </summary>
		Public Shared Function ValidateAreaCode(AreaCode As String) As Boolean
			Dim NumberToCheck = FormattedAreaCode(AreaCode)
			If String.IsNullOrEmpty(NumberToCheck) Then Return False
			Dim expr As New Regex("(?!0.*)(?!1.*)(?!388)(?!555)(?!900)(?!911)(?!991)^\d{3}$")
			Return expr.IsMatch(NumberToCheck.Trim)
		End Function

		''' <summary>
		''' Returns Nothing instead of an empty string when nothing remains after stripping, and
		''' ValidateAreaCode relies on that to return False.
		''' </summary>
		Public Shared Function FormattedAreaCode(AreaCode As String) As String
			If String.IsNullOrEmpty(AreaCode) Then Return Nothing
			Dim result As String = RemoveNonNumericCharacters(AreaCode)
			Return If(String.IsNullOrEmpty(result), Nothing, result)
		End Function
#End Region

		''' <summary>
		''' The result has hyphens and other non-digits stripped, so "12345-6789" is rebuilt
		''' unchanged and "12345 6789" gains its hyphen. Any digit count other than 5 or 9 throws,
		''' as does empty input.
		''' </summary>
		Public Shared Function FormatZipCode(ZipCode As String) As String
			If String.IsNullOrEmpty(ZipCode) Then Throw New FormatException("ZipCode must be supplied.")

			Dim result As String = RemoveNonNumericCharacters(ZipCode)

			Select Case result.Length
				Case 5
				Case 9
					result = String.Format("{0}-{1}", result.Substring(0, 5), result.Substring(5))
				Case Else
					Throw New FormatException("ZipCode could not be formatted correctly.")
			End Select

			Return result
		End Function

		''' <summary>
		''' Only hyphens and spaces are removed before matching. Any other punctuation makes the
		''' match fail, as do all-zero or all-nine starts, including a 9-digit value that begins
		''' with five zeros.
		''' </summary>
		Public Shared Function ValidateZipCode(ZipCode As String) As Boolean
			If String.IsNullOrEmpty(ZipCode) Then Return False

			Dim ZipCodeExpression As New Regex("^(?!00000)^(?!99999)^\d{5}(\d{4})?$")
			Dim RemovedCharacters As String() = {"-", " "}
			Dim CleanedZipCode = ZipCode.Remove(RemovedCharacters)
			Return ZipCodeExpression.IsMatch(CleanedZipCode)
		End Function

		''' <summary>
		''' Regex.Replace throws ArgumentNullException on Nothing, so callers here check for empty
		''' input before calling it.
		''' </summary>
		Public Shared Function RemoveNonNumericCharacters(InputString As String) As String
			'Removes all non-numeric characters from the string.
			Dim stripper As New Regex("\D*")
			Return stripper.Replace(InputString, String.Empty)
		End Function

		Public Shared Function ValidateSSN(SSN As String) As Boolean
			' No validation needed if we aren't gonna store it!
			If String.IsNullOrEmpty(SSN) Then Return True

			'Patterns that should not be contained in the first number block
			'000
			'666
			'9xx
			'00	Middle number block
			'0000 end number block

			Dim expression As String = "^(?!000)(?!666)(?<SSN3>[0-6]\d{2}|7(?:[0-6]\d|7[012]))([- ]?)(?!00)(?<SSN2>\d\d)\1(?!0000)(?<SSN4>\d{4})$"
			' The separator captured after the first block must repeat through \1 after the middle
			' block. As a result, "123-45-6789", "123 45 6789" and "123456789" can match, but
			' mixed separators such as "123-45 6789" cannot. The first block may be at most 772.
			Return Regex.IsMatch(SSN, expression)
		End Function

		''' <summary>
		''' isWrongFormat is written only when validation fails, so on success it keeps whatever
		''' value the caller passed in. On failure it becomes False only when the input, with only
		''' hyphens removed, is nine characters that parse as an Integer, which means a well-shaped
		''' number with a forbidden block value. A space-separated number therefore always reports
		''' the wrong format.
		''' </summary>
		Public Shared Function ValidateSSN(SSN As String, ByRef isWrongFormat As Boolean) As Boolean
			Dim r = ValidateSSN(SSN)
			If Not r Then
				isWrongFormat = True
				Dim str As String = SSN.Replace("-", "")
				Dim o As Integer
				If str.Length = 9 AndAlso Integer.TryParse(str, o) Then isWrongFormat = False
			End If
			Return r
		End Function

		Public Shared Function ValidateEmail(Email As String) As Boolean
			' No validation needed if we aren't gonna store it!
			If String.IsNullOrEmpty(Email) Then Return True

			' The domain is either dot-terminated labels or a bracketed three-part numeric prefix,
			' followed by a final part of 2 to 4 letters or 1 to 3 digits. A top-level domain of
			' five or more letters therefore fails.
			Dim expression As String = "^([a-zA-Z0-9_\-\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([a-zA-Z0-9\-]+\.)+))([a-zA-Z]{2,4}|[0-9]{1,3})(\]?)$"
			Return Regex.IsMatch(Email, expression)
		End Function

		Public Shared Function ValidateUrl(Url As String) As Boolean
			' No validation needed if we aren't gonna store it!
			If String.IsNullOrEmpty(Url) Then Return True

			Dim expression As String = "(?<http>(http:[/][/]|www.)([a-z]|[A-Z]|[0-9]|[/.]|[~])*)"
			Return Regex.IsMatch(Url, expression)
		End Function

		''' <summary>
		''' A blank ZipCode yields an empty string even when the street lines are present.
		''' Concatenating with String.Empty turns a Nothing terminator into "", which then falls
		''' back to a single space between street lines and ", " before the last line. Example with
		''' no terminator: "1 Main St", "Apt 2", "Springfield", "IL", "627011234" gives "1 Main St
		''' Apt 2, Springfield, IL 62701-1234".
		''' </summary>
		Public Shared Function FormatAddress(LineTerminator As String,
									  AddressLine1 As String,
									  AddressLine2 As String,
									  AddressLine3 As String,
									  City As String,
									  County As String,
									  StateAbbreviation As String,
									  ZipCode As String,
									  UseUpperCase As Boolean) As String
			If String.IsNullOrWhiteSpace(ZipCode) Then Return String.Empty

			Dim newline As String = String.Empty & LineTerminator
			newline = If(String.IsNullOrEmpty(newline), " ", newline)
			Dim LastLine As String = FormatAddressLastLine(City, County, StateAbbreviation, ZipCode, UseUpperCase)
			Dim NewAddress As String = String.Empty

			If Not String.IsNullOrWhiteSpace(AddressLine1) Then NewAddress &= If(String.IsNullOrEmpty(NewAddress), AddressLine1.Trim, newline & AddressLine1.Trim)
			If Not String.IsNullOrWhiteSpace(AddressLine2) Then NewAddress &= If(String.IsNullOrEmpty(NewAddress), AddressLine2.Trim, newline & AddressLine2.Trim)
			If Not String.IsNullOrWhiteSpace(AddressLine3) Then NewAddress &= If(String.IsNullOrEmpty(NewAddress), AddressLine3.Trim, newline & AddressLine3.Trim)
			If Not String.IsNullOrWhiteSpace(LastLine) Then NewAddress &= If(String.IsNullOrEmpty(NewAddress), LastLine.Trim, If(newline = " ", ", ", newline) & LastLine.Trim)

			Return NewAddress
		End Function

		''' <summary>
		''' The parts are joined as City, ", " State, then ZIP, using ", " before the ZIP only when
		''' there is no state. The county goes last, after the ZIP. UseUpperCase changes only the
		''' word County, not the text the caller supplied.
		''' </summary>
		Public Shared Function FormatAddressLastLine(City As String,
											  County As String,
											  StateAbbreviation As String,
											  ZipCode As String,
											  UseUpperCase As Boolean) As String

			If String.IsNullOrWhiteSpace(ZipCode) Then Return String.Empty
			Dim fZipCode As String = FormatAddressZipCode(ZipCode)
			Dim FormattedLastLine As String = String.Empty

			If Not String.IsNullOrWhiteSpace(City) Then FormattedLastLine &= If(String.IsNullOrEmpty(FormattedLastLine), City.Trim, " " & City.Trim)
			If Not String.IsNullOrWhiteSpace(StateAbbreviation) Then FormattedLastLine &= If(String.IsNullOrEmpty(FormattedLastLine), StateAbbreviation.Trim, ", " & StateAbbreviation.Trim)
			If Not String.IsNullOrWhiteSpace(fZipCode) Then FormattedLastLine &= If(String.IsNullOrEmpty(FormattedLastLine), fZipCode.Trim, If(String.IsNullOrWhiteSpace(StateAbbreviation), ", ", " ") & fZipCode.Trim)
			If Not String.IsNullOrWhiteSpace(County) Then
				If UseUpperCase Then
					FormattedLastLine &= If(String.IsNullOrEmpty(FormattedLastLine), County.Trim & " COUNTY", " " & County.Trim & " COUNTY")
				Else
					FormattedLastLine &= If(String.IsNullOrEmpty(FormattedLastLine), County.Trim & " County", " " & County.Trim & " County")
				End If
			End If

			Return FormattedLastLine
		End Function

		''' <summary>
		''' This is a lenient version of FormatZipCode that never throws. Only hyphens are removed,
		''' nine characters get a hyphen after the fifth, and any other length is returned trimmed
		''' and without hyphens.
		''' </summary>
		Public Shared Function FormatAddressZipCode(ZipCode As String) As String
			If String.IsNullOrWhiteSpace(ZipCode) Then Return String.Empty

			Dim fZipCode As String = ZipCode.Trim.Replace("-", "")

			If fZipCode.Length = 9 Then
				Return Left(fZipCode, 5) & "-" & Mid(fZipCode, 6)
			Else
				Return fZipCode
			End If
		End Function

		''' <summary>
		''' Concatenating with String.Empty turns Nothing into "" before Trim. The middle name is
		''' always reduced to an upper-case initial and a period.
		''' </summary>
		Public Shared Function FormatFullName(FirstName As String, MiddleName As String, LastName As String, Suffix As String, Optional LastNameFirst As Boolean = False) As String
			Dim Fname As String = (String.Empty & FirstName).Trim
			Dim MName As String = (String.Empty & MiddleName).Trim
			Dim Lname As String = (String.Empty & LastName).Trim
			Dim Ssffix As String = (String.Empty & Suffix).Trim

			' Example: Doe, Jo, quincy, Jr gives "Doe, Jo Q. Jr". Without a first name it gives
			' "Doe, Q. Jr", and a comma comes before the suffix only when both the first and
			' middle names are blank, as in "Doe, Jr".
			If LastNameFirst Then
				Dim newFullName As String = String.Empty

				If Not String.IsNullOrWhiteSpace(Lname) Then newFullName = Lname

				If Not String.IsNullOrWhiteSpace(Fname) Then
					newFullName &= If(String.IsNullOrWhiteSpace(newFullName), Fname, ", " & Fname)
				End If

				If Not String.IsNullOrWhiteSpace(MName) Then
					Dim newMN As String = Left(MName, 1).ToUpper & "."
					newFullName &= If(String.IsNullOrWhiteSpace(newFullName), newMN, If(String.IsNullOrWhiteSpace(Fname), ", ", " ") & newMN)
				End If

				If Not String.IsNullOrWhiteSpace(Ssffix) Then
					newFullName &= If(String.IsNullOrWhiteSpace(newFullName), Ssffix, If(String.IsNullOrWhiteSpace(Fname) AndAlso String.IsNullOrWhiteSpace(MName), ", ", " ") & Ssffix)
				End If

				Return newFullName
			Else
				' Example: Jo, quincy, Doe, Jr gives "Jo Q. Doe Jr". Blank parts are skipped
				' without doubling the spaces.
				Dim newFullName As String = String.Empty

				If Not String.IsNullOrWhiteSpace(Fname) Then newFullName = Fname

				If Not String.IsNullOrWhiteSpace(MName) Then
					Dim newMN As String = Left(MName, 1).ToUpper & "."
					newFullName &= If(String.IsNullOrWhiteSpace(newFullName), newMN, " " & newMN)
				End If

				If Not String.IsNullOrWhiteSpace(Lname) Then newFullName &= If(String.IsNullOrWhiteSpace(newFullName), Lname, " " & Lname)
				If Not String.IsNullOrWhiteSpace(Ssffix) Then newFullName &= If(String.IsNullOrWhiteSpace(newFullName), Ssffix, " " & Ssffix)

				Return newFullName
			End If
		End Function
	End Class

	''' <summary>
	''' Holds one postal address as up to three street lines plus city, state and ZIP. The
	''' part-based constructors validate their input, but the parsing constructor and the property
	''' setters do not.
	''' </summary>
	Public Class AddressFormat
		Dim m_StreetAddress1 As String
		Dim m_StreetAddress2 As String
		Dim m_StreetAddress3 As String
		Dim m_City As String
		Dim m_State As String
		Dim m_ZipCode As String

		''' <param name="FullAddress">Contains address with line terminated by br or CrLf.  City may be terminated by nbsp or double space.</param>
		Sub New(FullAddress As String)
			Dim newline As String = String.Empty
			' If "&nbsp;" occurs anywhere, it is used as the space for every split, including the
			' double-space ZIP separator.
			Dim space As String = If(FullAddress.Contains("&nbsp;"), "&nbsp;", " ")

			' Line-break markers are checked in this order, and the first one found is used for
			' the whole string. A double space is the last resort, and the double space before the
			' ZIP can also trigger that fallback.
			If FullAddress.Contains("<br />") Then
				newline = "<br />"
			ElseIf FullAddress.Contains("<br/>") Then
				newline = "<br/>"
			ElseIf FullAddress.Contains("<br>") Then
				newline = "<br>"
			ElseIf FullAddress.Contains(ControlChars.CrLf) Then
				newline = ControlChars.CrLf
			ElseIf FullAddress.Contains(space & space) Then
				newline = space & space
			End If

			Dim Working As String = FullAddress.Trim

			' The parts are taken off the end in order: ZIP after the last double space, then
			' state after the last comma and space, then city after the last line break. Each step
			' removes its text from Working so the next search sees the new end. Example: "1 Main
			' St<br />Springfield, IL  62701" gives ZIP "62701", state "IL", city "Springfield"
			' and street "1 Main St".
			m_ZipCode = Working.SubstringAfterLast(space & space)
			Working = Working.Remove(space & space & m_ZipCode)
			m_State = Working.SubstringAfterLast("," & space)
			Working = Working.Remove("," & space & m_State)

			' With no line-break marker, the city and street fields stay Nothing, and the leftover
			' text is discarded.
			If Not newline = String.Empty Then
				m_City = Working.SubstringAfterLast(newline).Trim
				Working = Working.Remove(newline & m_City)

				If Working.Contains(newline) Then
					m_StreetAddress1 = Working.SubstringBeforeFirst(newline)
					Working = Working.Remove(m_StreetAddress1 & newline)
					If Working.Contains(newline) Then
						m_StreetAddress2 = Working.SubstringBeforeFirst(newline)
						Working = Working.Remove(m_StreetAddress2 & newline)
						m_StreetAddress3 = Working
					Else
						m_StreetAddress2 = Working
					End If
				Else
					m_StreetAddress1 = Working
				End If
			End If
		End Sub

		Sub New(StreetAddress1 As String, City As String, State As String, ZipCode As String)
			Me.New(StreetAddress1, Nothing, Nothing, City, State, ZipCode)
		End Sub

		Sub New(StreetAddress1 As String, StreetAddress2 As String, City As String, State As String, ZipCode As String)
			Me.New(StreetAddress1, StreetAddress2, Nothing, City, State, ZipCode)
		End Sub

		''' <summary>
		''' Only StreetAddress1, City and State must be non-empty. The ZIP must pass
		''' US.ValidateZipCode, which also lets the format properties below call FormatZipCode
		''' without it throwing.
		''' </summary>
		Sub New(StreetAddress1 As String, StreetAddress2 As String, StreetAddress3 As String, City As String, State As String, ZipCode As String)
			If String.IsNullOrEmpty(StreetAddress1) Then Throw New FormatException("Street Address 1 must be provided.")
			If String.IsNullOrEmpty(City) Then Throw New FormatException("City must be provided.")
			If String.IsNullOrEmpty(State) Then Throw New FormatException("State must be provided.")
			If Not US.ValidateZipCode(ZipCode) Then Throw New FormatException("Invalid Zip Code.")
			m_StreetAddress1 = StreetAddress1
			m_StreetAddress2 = StreetAddress2
			m_StreetAddress3 = StreetAddress3
			m_City = City
			m_State = State
			m_ZipCode = ZipCode
		End Sub

		''' <summary>
		''' Uses "&lt;br /&gt;", ",&amp;nbsp;" and "&amp;nbsp;&amp;nbsp;" as separators, the same
		''' markers the parsing constructor looks for. Every property below throws FormatException
		''' when the stored ZIP is not 5 or 9 digits.
		''' </summary>
		Public ReadOnly Property FormatForWeb As String
			Get
				Dim result As New System.Text.StringBuilder
				With result
					.Append(m_StreetAddress1)
					If Not String.IsNullOrEmpty(m_StreetAddress2) Then
						.Append("<br />")
						.Append(m_StreetAddress2)
					End If
					If Not String.IsNullOrEmpty(m_StreetAddress3) Then
						.Append("<br />")
						.Append(m_StreetAddress3)
					End If
					.Append("<br />")
					.Append(m_City)
					.Append(",&nbsp;")
					.Append(m_State)
					.Append("&nbsp;&nbsp;")
					.Append(US.FormatZipCode(m_ZipCode))
				End With
				Return result.ToString
			End Get
		End Property

		''' <summary>
		''' Every part, including the city, is separated by a double &amp;nbsp;, so unlike the text
		''' version there is no comma before the city.
		''' </summary>
		Public ReadOnly Property FormatSingleLineForWeb As String
			Get
				Dim result As New System.Text.StringBuilder
				With result
					.Append(m_StreetAddress1)
					If Not String.IsNullOrEmpty(m_StreetAddress2) Then
						.Append("&nbsp;&nbsp;")
						.Append(m_StreetAddress2)
					End If
					If Not String.IsNullOrEmpty(m_StreetAddress3) Then
						.Append("&nbsp;&nbsp;")
						.Append(m_StreetAddress3)
					End If
					.Append("&nbsp;&nbsp;")
					.Append(m_City)
					.Append(",&nbsp;")
					.Append(m_State)
					.Append("&nbsp;&nbsp;")
					.Append(US.FormatZipCode(m_ZipCode))
				End With
				Return result.ToString
			End Get
		End Property

		''' <summary>
		''' The CrLf, ", " and double-space separators match what the parsing constructor recognises
		''' for plain text.
		''' </summary>
		Public ReadOnly Property FormatForText As String
			Get
				Dim result As New System.Text.StringBuilder
				With result
					.Append(m_StreetAddress1)
					.Append(ControlChars.CrLf)
					If Not String.IsNullOrEmpty(m_StreetAddress2) Then
						.Append(m_StreetAddress2)
						.Append(ControlChars.CrLf)
					End If
					If Not String.IsNullOrEmpty(m_StreetAddress3) Then
						.Append(m_StreetAddress3)
						.Append(ControlChars.CrLf)
					End If
					.Append(m_City)
					.Append(", ")
					.Append(m_State)
					.Append("  ")
					.Append(US.FormatZipCode(m_ZipCode))
				End With
				Return result.ToString
			End Get
		End Property

		''' <summary>
		''' Street lines are separated by two spaces, and a comma and space come before both the
		''' city and the state.
		''' </summary>
		Public ReadOnly Property FormatSingleLineForText As String
			Get
				Dim result As New System.Text.StringBuilder
				With result
					.Append(m_StreetAddress1)
					If Not String.IsNullOrEmpty(m_StreetAddress2) Then
						.Append("  ")
						.Append(m_StreetAddress2)
					End If
					If Not String.IsNullOrEmpty(m_StreetAddress3) Then
						.Append("  ")
						.Append(m_StreetAddress3)
					End If
					.Append(", ")
					.Append(m_City)
					.Append(", ")
					.Append(m_State)
					.Append("  ")
					.Append(US.FormatZipCode(m_ZipCode))
				End With
				Return result.ToString
			End Get
		End Property


		''' <summary>
		''' The setters store values without the checks the part-based constructor applies.
		''' </summary>
		Public Property StreetAddress1 As String
			Get
				Return m_StreetAddress1
			End Get
			Set(value As String)
				m_StreetAddress1 = value
			End Set
		End Property

		Public Property StreetAddress2 As String
			Get
				Return m_StreetAddress2
			End Get
			Set(value As String)
				m_StreetAddress2 = value
			End Set
		End Property

		Public Property StreetAddress3 As String
			Get
				Return m_StreetAddress3
			End Get
			Set(value As String)
				m_StreetAddress3 = value
			End Set
		End Property

		Public Property City As String
			Get
				Return m_City
			End Get
			Set(value As String)
				m_City = value
			End Set
		End Property

		Public Property State As String
			Get
				Return m_State
			End Get
			Set(value As String)
				m_State = value
			End Set
		End Property

		Public Property ZipCode As String
			Get
				Return m_ZipCode
			End Get
			Set(value As String)
				m_ZipCode = value
			End Set
		End Property

	End Class
End Namespace
