' Converts an appointment's apply option to and from an XML document, and formats it as text for a
' list view. SaveApplyOptionsData writes a root ApplyOptionsData element with an ID attribute.
' Beneath it go template text taken from a separate template-day argument, one block chosen by the
' object's runtime type, and the two exception option values. LoadApplyOptionsData reads the ID
' back and uses it alone to choose which subclass to build, finding the other values wherever they
' sit beneath the root. DisplayString instead branches on the Type property and casts to the
' matching subclass, using the module at the end for null-tolerant attribute reads and the list
' conversion.
Imports Tormevo.Framework
Imports Tormevo.Model.AppointmentModule

''' <summary>
''' Class to save and load appointment apply option data
''' </summary>
Public Class ApplyOptionsData
	''' <summary>
	''' Written as the root's ID attribute and read back as the only key LoadApplyOptionsData uses
	''' to pick a subclass, so each ID must keep mapping to the same subclass across a save and a
	''' load.
	''' </summary>
	Public Property ID As Integer
	''' <summary>
	''' Not written to XML; DisplayString branches on this value and casts the object to the
	''' matching subclass, so it has to agree with the object's runtime type.
	''' </summary>
	Public Property Type As ApplyOption
	''' <summary>
	''' Saved as the Value attribute of a SelectedHoliDateExceptionalOption element and read back
	''' from the first such element.
	''' </summary>
	Public Property HoliDateExceptionOptionText As String
	''' <summary>
	''' Saved as the Value attribute of a SelectedNonWorkingDateExceptionalOption element and read
	''' back from the first such element.
	''' </summary>
	Public Property NonWorkingDateExceptionOptionText As String
	''' <summary>
	''' Filled on load from the first TemplateInformation element only; SaveApplyOptionsData never
	''' writes this property but builds its template elements from the TemplateDayInfo argument.
	''' </summary>
	Public Property TemplateText As String

	''' <summary>
	''' The apply option comes last here, unlike the property order, and ends up in Type.
	''' </summary>
	Public Sub New(InID As Integer, HoliDateText As String, NonWorkingDateText As String, _TemplateText As String, ApplyOption As ApplyOption)
		ID = InID
		Type = ApplyOption
		HoliDateExceptionOptionText = HoliDateText
		NonWorkingDateExceptionOptionText = NonWorkingDateText
		TemplateText = _TemplateText
	End Sub


	''' <summary>
	''' Load Appointment apply option data
	''' </summary>
	Public Shared Function LoadApplyOptionsData(Doc As XDocument) As ApplyOptionsData
		' Stays Nothing, and is returned as Nothing, when the ID matches none of the cases below.
		Dim objApplyOptionsData As ApplyOptionsData = Nothing
		' These are the children of the document itself, so the sequence holds the root when it is
		' named ApplyOptionsData and is empty otherwise; every read below goes through the
		' sequence form of AttributeValue or through Descendants.
		Dim _XElement As IEnumerable(Of XElement) = Doc.Elements("ApplyOptionsData")

		' The ID attribute alone picks the subclass. A missing ID, or a root with another name,
		' gives Nothing here and Integer.Parse throws ArgumentNullException; a non-numeric ID
		' throws FormatException. Example: ID="6" builds a BooleanApplyOptionWeek.
		Select Case Integer.Parse(_XElement.AttributeValue("ID"))
			Case 1
				' Each (0) index on a Descendants sequence yields Nothing when that element is
				' absent, and the element form of AttributeValue turns that into Nothing instead
				' of throwing. A missing exception option or template therefore arrives as
				' Nothing. The ID is passed on as the attribute string, not as the parsed number.
				objApplyOptionsData = New BooleanApplyOptionDay(_XElement.AttributeValue("ID"), _XElement.Descendants("SelectedHoliDateExceptionalOption")(0).AttributeValue("Value"), _XElement.Descendants("SelectedNonWorkingDateExceptionalOption")(0).AttributeValue("Value"), _XElement.Descendants("TemplateInformation")(0).AttributeValue("Template"), _XElement.Descendants("ApplyOptions").Descendants("EveryDay").AttributeValue("Value"))
			Case 6
				objApplyOptionsData = New BooleanApplyOptionWeek(_XElement.AttributeValue("ID"), _XElement.Descendants("SelectedHoliDateExceptionalOption")(0).AttributeValue("Value"), _XElement.Descendants("SelectedNonWorkingDateExceptionalOption")(0).AttributeValue("Value"), _XElement.Descendants("TemplateInformation")(0).AttributeValue("Template"), _XElement.Descendants("ApplyOptions").Descendants("EveryWeek").AttributeValue("Value"))

			Case 10
				objApplyOptionsData = New BooleanApplyOptionMonth(_XElement.AttributeValue("ID"), _XElement.Descendants("SelectedHoliDateExceptionalOption")(0).AttributeValue("Value"), _XElement.Descendants("SelectedNonWorkingDateExceptionalOption")(0).AttributeValue("Value"), _XElement.Descendants("TemplateInformation")(0).AttributeValue("Template"), _XElement.Descendants("ApplyOptions").Descendants("EveryMonth").AttributeValue("Value"))
			Case 2
				' ToString is called on the attribute value, so a NumberOfDays element carrying a
				' Value attribute must be present. Descendants finds it at any depth, including
				' directly under the root where SaveApplyOptionsData puts it.
				objApplyOptionsData = New NumberApplyOptionDay(_XElement.AttributeValue("ID"), _XElement.Descendants("SelectedHoliDateExceptionalOption")(0).AttributeValue("Value"), _XElement.Descendants("SelectedNonWorkingDateExceptionalOption")(0).AttributeValue("Value"), _XElement.Descendants("TemplateInformation")(0).AttributeValue("Template"), _XElement.Descendants("NumberOfDays").AttributeValue("Value").ToString())

			Case 7
				objApplyOptionsData = New NumberApplyOptionWeek(_XElement.AttributeValue("ID"), _XElement.Descendants("SelectedHoliDateExceptionalOption")(0).AttributeValue("Value"), _XElement.Descendants("SelectedNonWorkingDateExceptionalOption")(0).AttributeValue("Value"), _XElement.Descendants("TemplateInformation")(0).AttributeValue("Template"), _XElement.Descendants("NumberOfWeeks").AttributeValue("Value").ToString())

			Case 11
				objApplyOptionsData = New NumberApplyOptionMonth(_XElement.AttributeValue("ID"), _XElement.Descendants("SelectedHoliDateExceptionalOption")(0).AttributeValue("Value"), _XElement.Descendants("SelectedNonWorkingDateExceptionalOption")(0).AttributeValue("Value"), _XElement.Descendants("TemplateInformation")(0).AttributeValue("Template"), _XElement.Descendants("NumberOfMonths").AttributeValue("Value").ToString())

			Case 4
				' Each Dates element becomes one MultiSelectionOptions, in document order.
				' IsSelected is True only for a Value of exactly "1", so "0", any other text or a
				' missing attribute all read as not selected. A document with no Dates elements
				' gives an empty list.
				Dim _DayOptions As List(Of MultiSelectionOptions) = _XElement.Descendants("ApplyOptions").Descendants("Dates").Select(Function(_Node As XElement) New MultiSelectionOptions() With {.ID = _Node.AttributeValue("ID"), .Option = _Node.AttributeValue("Text"), .IsSelected = _Node.AttributeValue("Value") = "1"}).ToList(Of MultiSelectionOptions)()

				objApplyOptionsData = New SelectedDatesEveyMonth(_XElement.AttributeValue("ID"), _XElement.Descendants("SelectedHoliDateExceptionalOption")(0).AttributeValue("Value"), _XElement.Descendants("SelectedNonWorkingDateExceptionalOption")(0).AttributeValue("Value"), _XElement.Descendants("TemplateInformation")(0).AttributeValue("Template"), _DayOptions)

			Case 5
				' Dates and Months are written together inside one ApplyOptions element, and are
				' told apart here by element name alone.
				Dim _DayOptions As List(Of MultiSelectionOptions) = _XElement.Descendants("ApplyOptions").Descendants("Dates").Select(Function(_Node As XElement) New MultiSelectionOptions() With {.ID = _Node.AttributeValue("ID"), .Option = _Node.AttributeValue("Text"), .IsSelected = _Node.AttributeValue("Value") = "1"}).ToList(Of MultiSelectionOptions)()
				Dim _MonthOptions As List(Of MultiSelectionOptions) = _XElement.Descendants("ApplyOptions").Descendants("Months").Select(Function(_Node As XElement) New MultiSelectionOptions() With {.ID = _Node.AttributeValue("ID"), .Option = _Node.AttributeValue("Text"), .IsSelected = _Node.AttributeValue("Value") = "1"}).ToList(Of MultiSelectionOptions)()

				objApplyOptionsData = New SelectedDatesSelectedMonths(_XElement.AttributeValue("ID"), _XElement.Descendants("SelectedHoliDateExceptionalOption")(0).AttributeValue("Value"), _XElement.Descendants("SelectedNonWorkingDateExceptionalOption")(0).AttributeValue("Value"), _XElement.Descendants("TemplateInformation")(0).AttributeValue("Template"), _DayOptions, _MonthOptions)

			Case 3
				' Case 3 reads Days and Weeks, the element names SaveApplyOptionsData writes for
				' SelectedDaysSelectedWeeks.
				Dim _DayOptions As List(Of MultiSelectionOptions) = _XElement.Descendants("ApplyOptions").Descendants("Days").Select(Function(_Node As XElement) New MultiSelectionOptions() With {.ID = _Node.AttributeValue("ID"), .Option = _Node.AttributeValue("Text"), .IsSelected = _Node.AttributeValue("Value") = "1"}).ToList(Of MultiSelectionOptions)()
				Dim _WeekOptions As List(Of MultiSelectionOptions) = _XElement.Descendants("ApplyOptions").Descendants("Weeks").Select(Function(_Node As XElement) New MultiSelectionOptions() With {.ID = _Node.AttributeValue("ID"), .Option = _Node.AttributeValue("Text"), .IsSelected = _Node.AttributeValue("Value") = "1"}).ToList(Of MultiSelectionOptions)()

				objApplyOptionsData = New SelectedDaysSelectedWeeks(_XElement.AttributeValue("ID"), _XElement.Descendants("SelectedHoliDateExceptionalOption")(0).AttributeValue("Value"), _XElement.Descendants("SelectedNonWorkingDateExceptionalOption")(0).AttributeValue("Value"), _XElement.Descendants("TemplateInformation")(0).AttributeValue("Template"), _DayOptions, _WeekOptions)

			Case 8
				Dim _WeekOptions As List(Of MultiSelectionOptions) = _XElement.Descendants("ApplyOptions").Descendants("Weeks").Select(Function(_Node As XElement) New MultiSelectionOptions() With {.ID = _Node.AttributeValue("ID"), .Option = _Node.AttributeValue("Text"), .IsSelected = _Node.AttributeValue("Value") = "1"}).ToList(Of MultiSelectionOptions)()

				objApplyOptionsData = New SelectedWeeksEveyMonth(_XElement.AttributeValue("ID"), _XElement.Descendants("SelectedHoliDateExceptionalOption")(0).AttributeValue("Value"), _XElement.Descendants("SelectedNonWorkingDateExceptionalOption")(0).AttributeValue("Value"), _XElement.Descendants("TemplateInformation")(0).AttributeValue("Template"), _WeekOptions)

			Case 9
				Dim _WeekOptions As List(Of MultiSelectionOptions) = _XElement.Descendants("ApplyOptions").Descendants("Weeks").Select(Function(_Node As XElement) New MultiSelectionOptions() With {.ID = _Node.AttributeValue("ID"), .Option = _Node.AttributeValue("Text"), .IsSelected = _Node.AttributeValue("Value") = "1"}).ToList(Of MultiSelectionOptions)()
				Dim _MonthOptions As List(Of MultiSelectionOptions) = _XElement.Descendants("ApplyOptions").Descendants("Months").Select(Function(_Node As XElement) New MultiSelectionOptions() With {.ID = _Node.AttributeValue("ID"), .Option = _Node.AttributeValue("Text"), .IsSelected = _Node.AttributeValue("Value") = "1"}).ToList(Of MultiSelectionOptions)()

				objApplyOptionsData = New SelectedWeeksSelectedMonths(_XElement.AttributeValue("ID"), _XElement.Descendants("SelectedHoliDateExceptionalOption")(0).AttributeValue("Value"), _XElement.Descendants("SelectedNonWorkingDateExceptionalOption")(0).AttributeValue("Value"), _XElement.Descendants("TemplateInformation")(0).AttributeValue("Template"), _WeekOptions, _MonthOptions)

			Case 12
				' Case 12 reads only Months, the one list SaveApplyOptionsData writes for
				' SelectedMonths.
				Dim _MonthOptions As List(Of MultiSelectionOptions) = _XElement.Descendants("ApplyOptions").Descendants("Months").Select(Function(_Node As XElement) New MultiSelectionOptions() With {.ID = _Node.AttributeValue("ID"), .Option = _Node.AttributeValue("Text"), .IsSelected = _Node.AttributeValue("Value") = "1"}).ToList(Of MultiSelectionOptions)()

				objApplyOptionsData = New SelectedMonths(_XElement.AttributeValue("ID"), _XElement.Descendants("SelectedHoliDateExceptionalOption")(0).AttributeValue("Value"), _XElement.Descendants("SelectedNonWorkingDateExceptionalOption")(0).AttributeValue("Value"), _XElement.Descendants("TemplateInformation")(0).AttributeValue("Template"), _MonthOptions)
		End Select

		Return objApplyOptionsData
	End Function

	''' <summary>
	''' Save Appointment Apply Option Data
	''' </summary>
	Public Shared Function SaveApplyOptionsData(ApplyOptionsData As ApplyOptionsData, SelectedTemplateDayInfo As TemplateDayInfo) As XDocument
		Dim _XDocument As New XDocument()
		Dim _XElement As XElement = Nothing
		_XElement = New XElement("ApplyOptionsData")
		' Only the ID is written as an attribute; Type and TemplateText are not stored, so a
		' reload depends on the ID alone.
		_XElement.SetAttributeValue("ID", ApplyOptionsData.ID)

		' Without a template-day argument no TemplateInformation element is written, and a later
		' load gets Nothing for the template text.
		If SelectedTemplateDayInfo IsNot Nothing Then
			' One TemplateInformation element is added per detail, though LoadApplyOptionsData
			' reads only the first.
			For Each DayInfoDetail As TemplateDayInfoDetail In SelectedTemplateDayInfo.TemplateDayInfoDetails
				Dim _Element As New XElement("TemplateInformation")
				Dim TemplateStr As String = String.Empty

				For Each SubDetail As TemplateDayInfoSubDetail In DayInfoDetail.SubDetails
					' Each sub detail is preceded by two spaces, so the parts end up separated by
					' two spaces.
					TemplateStr += "  " + SubDetail.SubDetail
				Next

				' Trim drops the leading pair of spaces. Example: sub details "A" and "B" build "
				' A  B", which becomes "A  B"; a detail with no sub details gives an empty
				' Template value.
				TemplateStr = Trim(TemplateStr)

				_Element.SetAttributeValue("Template", TemplateStr)
				_XElement.Add(_Element)
			Next
		End If


		' The type blocks below are separate If statements rather than an Else chain, so the
		' object gets every block whose type test it passes.
		If TypeOf (ApplyOptionsData) Is BooleanApplyOptionDay Then

			Dim everyDayElement As New XElement("EveryDay")
			' True is written as the text "Yes" and False as "No"; the loader hands the raw
			' attribute text on to the constructor.
			everyDayElement.SetAttributeValue("Value", If((CType(ApplyOptionsData, BooleanApplyOptionDay)).SelectedOption, "Yes", "No"))
			_XElement.Add(everyDayElement)
		End If

		If TypeOf (ApplyOptionsData) Is BooleanApplyOptionWeek Then
			Dim everyWeekElement As New XElement("EveryWeek")
			everyWeekElement.SetAttributeValue("Value", If((CType(ApplyOptionsData, BooleanApplyOptionWeek)).SelectedOption, "Yes", "No"))
			_XElement.Add(everyWeekElement)
		End If

		If TypeOf (ApplyOptionsData) Is BooleanApplyOptionMonth Then
			Dim everyMonthElement As New XElement("EveryMonth")
			everyMonthElement.SetAttributeValue("Value", If((CType(ApplyOptionsData, BooleanApplyOptionMonth)).SelectedOption, "Yes", "No"))
			_XElement.Add(everyMonthElement)
		End If

		If TypeOf (ApplyOptionsData) Is NumberApplyOptionDay Then
			Dim numberOfDayElement As New XElement("NumberOfDays")
			' SetAttributeValue turns Answer into text. A Nothing value would leave the attribute
			' out, and the loader would then have nothing to call ToString on.
			numberOfDayElement.SetAttributeValue("Value", (CType(ApplyOptionsData, NumberApplyOptionDay)).Answer)
			_XElement.Add(numberOfDayElement)
		End If

		If TypeOf (ApplyOptionsData) Is NumberApplyOptionWeek Then
			Dim numberOfWeekElement As New XElement("NumberOfWeeks")
			numberOfWeekElement.SetAttributeValue("Value", (CType(ApplyOptionsData, NumberApplyOptionWeek)).Answer)
			_XElement.Add(numberOfWeekElement)
		End If

		If TypeOf (ApplyOptionsData) Is NumberApplyOptionMonth Then
			Dim numberOfMonthElement As New XElement("NumberOfMonths")
			numberOfMonthElement.SetAttributeValue("Value", (CType(ApplyOptionsData, NumberApplyOptionMonth)).Answer)
			_XElement.Add(numberOfMonthElement)
		End If


		If TypeOf (ApplyOptionsData) Is SelectedDatesEveyMonth Then
			' The selection lists go inside a single ApplyOptions child. Every entry is written,
			' selected or not, with its selection as "1" or "0", and "1" is the only value the
			' loader reads as selected.
			Dim ApplyOptionsElement As New XElement("ApplyOptions")
			Dim SelectedDatesEveyMonthOptions As SelectedDatesEveyMonth = CType(ApplyOptionsData, SelectedDatesEveyMonth)
			For Each data As MultiSelectionOptions In SelectedDatesEveyMonthOptions.SelectedDates
				Dim DatesEmeyMonthElement As New XElement("Dates")
				DatesEmeyMonthElement.SetAttributeValue("ID", data.ID)
				DatesEmeyMonthElement.SetAttributeValue("Text", data.Option)
				DatesEmeyMonthElement.SetAttributeValue("Value", If(data.IsSelected = True, "1", "0"))
				ApplyOptionsElement.Add(DatesEmeyMonthElement)

			Next
			_XElement.Add(ApplyOptionsElement)
		End If

		If TypeOf (ApplyOptionsData) Is SelectedDatesSelectedMonths Then
			Dim ApplyOptionsElement As New XElement("ApplyOptions")
			Dim SelectedDatesSelectedMonthsOptions As SelectedDatesSelectedMonths = CType(ApplyOptionsData, SelectedDatesSelectedMonths)
			For Each data As MultiSelectionOptions In SelectedDatesSelectedMonthsOptions.SelectedDates
				Dim DatesEmeyMonthElement As New XElement("Dates")
				DatesEmeyMonthElement.SetAttributeValue("ID", data.ID)
				DatesEmeyMonthElement.SetAttributeValue("Text", data.Option)
				DatesEmeyMonthElement.SetAttributeValue("Value", If(data.IsSelected = True, "1", "0"))
				ApplyOptionsElement.Add(DatesEmeyMonthElement)

			Next

			' Months follow Dates inside the same ApplyOptions element; the loader separates them
			' by element name, not by position.
			For Each data As MultiSelectionOptions In SelectedDatesSelectedMonthsOptions.SelectedMonths
				Dim SelectedMonthsElement As New XElement("Months")
				SelectedMonthsElement.SetAttributeValue("ID", data.ID)
				SelectedMonthsElement.SetAttributeValue("Text", data.Option)
				SelectedMonthsElement.SetAttributeValue("Value", If(data.IsSelected = True, "1", "0"))
				ApplyOptionsElement.Add(SelectedMonthsElement)
			Next
			_XElement.Add(ApplyOptionsElement)
		End If

		If TypeOf (ApplyOptionsData) Is SelectedDaysSelectedWeeks Then
			Dim ApplyOptionsElement As New XElement("ApplyOptions")
			Dim SelectedDaysSelectedWeeksOptions As SelectedDaysSelectedWeeks = CType(ApplyOptionsData, SelectedDaysSelectedWeeks)
			For Each data As MultiSelectionOptions In SelectedDaysSelectedWeeksOptions.SelectedDays
				Dim SelectedDaysElement As New XElement("Days")
				SelectedDaysElement.SetAttributeValue("ID", data.ID)
				SelectedDaysElement.SetAttributeValue("Text", data.Option)
				SelectedDaysElement.SetAttributeValue("Value", If(data.IsSelected = True, "1", "0"))
				ApplyOptionsElement.Add(SelectedDaysElement)

			Next

			' Weeks follow Days inside the same ApplyOptions element, matching the two separate
			' lookups in case 3 of the loader.
			For Each data As MultiSelectionOptions In SelectedDaysSelectedWeeksOptions.SelectedWeeks
				Dim SelectedWeeksElement As New XElement("Weeks")
				SelectedWeeksElement.SetAttributeValue("ID", data.ID)
				SelectedWeeksElement.SetAttributeValue("Text", data.Option)
				SelectedWeeksElement.SetAttributeValue("Value", If(data.IsSelected = True, "1", "0"))
				ApplyOptionsElement.Add(SelectedWeeksElement)
			Next
			_XElement.Add(ApplyOptionsElement)
		End If

		If TypeOf (ApplyOptionsData) Is SelectedWeeksEveyMonth Then
			Dim ApplyOptionsElement As New XElement("ApplyOptions")
			Dim SelectedWeeksEveyMonthOptions As SelectedWeeksEveyMonth = CType(ApplyOptionsData, SelectedWeeksEveyMonth)
			For Each data As MultiSelectionOptions In SelectedWeeksEveyMonthOptions.SelectedWeeks
				Dim SelectedWeeksElement As New XElement("Weeks")
				SelectedWeeksElement.SetAttributeValue("ID", data.ID)
				SelectedWeeksElement.SetAttributeValue("Text", data.Option)
				SelectedWeeksElement.SetAttributeValue("Value", If(data.IsSelected = True, "1", "0"))
				ApplyOptionsElement.Add(SelectedWeeksElement)
			Next

			_XElement.Add(ApplyOptionsElement)
		End If

		If TypeOf (ApplyOptionsData) Is SelectedWeeksSelectedMonths Then
			Dim ApplyOptionsElement As New XElement("ApplyOptions")
			Dim SelectedWeeksSelectedMonthsOptions As SelectedWeeksSelectedMonths = CType(ApplyOptionsData, SelectedWeeksSelectedMonths)
			For Each data As MultiSelectionOptions In SelectedWeeksSelectedMonthsOptions.SelectedWeeks
				Dim SelectedWeeksElement As New XElement("Weeks")
				SelectedWeeksElement.SetAttributeValue("ID", data.ID)
				SelectedWeeksElement.SetAttributeValue("Text", data.Option)
				SelectedWeeksElement.SetAttributeValue("Value", If(data.IsSelected = True, "1", "0"))
				ApplyOptionsElement.Add(SelectedWeeksElement)

			Next

			For Each data As MultiSelectionOptions In SelectedWeeksSelectedMonthsOptions.SelectedMonths
				Dim SelectedMonthsElement As New XElement("Months")
				SelectedMonthsElement.SetAttributeValue("ID", data.ID)
				SelectedMonthsElement.SetAttributeValue("Text", data.Option)
				SelectedMonthsElement.SetAttributeValue("Value", If(data.IsSelected = True, "1", "0"))
				ApplyOptionsElement.Add(SelectedMonthsElement)
			Next
			_XElement.Add(ApplyOptionsElement)
		End If

		' Only Months elements are written for this type, matching case 12 of the loader.
		If TypeOf (ApplyOptionsData) Is SelectedMonths Then
			Dim ApplyOptionsElement As New XElement("ApplyOptions")
			Dim SelectedMonthsSelectedMonthsOptions As SelectedMonths = CType(ApplyOptionsData, SelectedMonths)
			For Each data As MultiSelectionOptions In SelectedMonthsSelectedMonthsOptions.SelectedMonths
				Dim SelectedMonthsElement As New XElement("Months")
				SelectedMonthsElement.SetAttributeValue("ID", data.ID)
				SelectedMonthsElement.SetAttributeValue("Text", data.Option)
				SelectedMonthsElement.SetAttributeValue("Value", If(data.IsSelected = True, "1", "0"))
				ApplyOptionsElement.Add(SelectedMonthsElement)
			Next
			_XElement.Add(ApplyOptionsElement)
		End If

		' The exception options are added after the type block. Order does not matter to the
		' loader, which finds them with Descendants. A Nothing text makes SetAttributeValue leave
		' the Value attribute out, and the loader then reads Nothing back.
		Dim selectedHoliDateExceptionElement As New XElement("SelectedHoliDateExceptionalOption")
		selectedHoliDateExceptionElement.SetAttributeValue("Value", ApplyOptionsData.HoliDateExceptionOptionText)
		_XElement.Add(selectedHoliDateExceptionElement)

		Dim selectedNonWorkingDateExceptionElement As New XElement("SelectedNonWorkingDateExceptionalOption")
		selectedNonWorkingDateExceptionElement.SetAttributeValue("Value", ApplyOptionsData.NonWorkingDateExceptionOptionText)
		_XElement.Add(selectedNonWorkingDateExceptionElement)

		' The returned document holds exactly this one root element.
		_XDocument.Add(_XElement)

		Return _XDocument
	End Function

	''' <summary>
	''' For show data in listview
	''' </summary>
	Public Shared Function DisplayString(ApplyOptionsData As ApplyOptionsData) As String
		' Every result starts with the option's StringValue and a line break; an ApplyOption value
		' that matches no case below returns just that first line.
		Dim displayText As String = ApplyOptionsData.Type.StringValue & vbCrLf
		' Branches on Type, not on the runtime type. Each CType below throws InvalidCastException
		' if the object is not the subclass that its Type names.
		Select Case ApplyOptionsData.Type

			Case ApplyOption.EveryDay
				displayText = displayText & "Every Day is Selected"

			Case ApplyOption.EveryWeek
				displayText = displayText & "Every Week is Selected"

			Case ApplyOption.EveryMonth
				displayText = displayText & "Every Month is Selected"

			Case ApplyOption.NumberOfDays
				' Example: with Answer 3 the second line reads "After every 3 Number of days".
				displayText = displayText & "After every " & (CType(ApplyOptionsData, NumberApplyOptionDay)).Answer & " Number of days"

			Case ApplyOption.NumberOfWeeks
				displayText = displayText & "After every " & (CType(ApplyOptionsData, NumberApplyOptionWeek)).Answer & " Number of weeks"

			Case ApplyOption.NumberOfMonths

				displayText = displayText & "After every " & (CType(ApplyOptionsData, NumberApplyOptionMonth)).Answer & " Number of months"

			Case ApplyOption.SelectedDatesEveyMonth
				' The joined text starts with one space, which stays in front of the first item.
				Dim strSelectedDatesEveyMonth As String = " "
				Dim SelectedDatesEveyMonthOptions As SelectedDatesEveyMonth = CType(ApplyOptionsData, SelectedDatesEveyMonth)
				' Joins the Option text of each entry that has IsSelected set.
				For Each data As MultiSelectionOptions In SelectedDatesEveyMonthOptions.SelectedDates
					If data.IsSelected Then
						strSelectedDatesEveyMonth += data.Option & ", "
					End If
				Next
				' Example: selected entries "1" and "15" build " 1, 15, " before the trailing ", "
				' is handed to RemoveLast. With nothing selected the text is just the leading
				' space.
				strSelectedDatesEveyMonth = strSelectedDatesEveyMonth.RemoveLast(", ")
				' The result has four lines: the type text, "On ", the dates and "every month".
				displayText = displayText & "On " + vbCrLf + strSelectedDatesEveyMonth + vbCrLf + "every month"

			Case ApplyOption.SelectedDatesSelectedMonths
				Dim strSelectedDayEveyMonth As String = " "
				Dim strSelectedMonth As String = " "
				Dim SelectedDatesSelectedMonthsOptions As SelectedDatesSelectedMonths = CType(ApplyOptionsData, SelectedDatesSelectedMonths)
				' Joins each date entry that has IsSelected set, then each such month entry below.
				For Each data As MultiSelectionOptions In SelectedDatesSelectedMonthsOptions.SelectedDates.Where(Function(_O) _O.IsSelected)
					strSelectedDayEveyMonth += data.Option & ", "
				Next
				strSelectedDayEveyMonth = strSelectedDayEveyMonth.RemoveLast(", ")


				For Each data As MultiSelectionOptions In SelectedDatesSelectedMonthsOptions.SelectedMonths.Where(Function(_O) _O.IsSelected)
					strSelectedMonth += data.Option & ", "
				Next
				strSelectedMonth = strSelectedMonth.RemoveLast(", ")
				' The result has five lines: the type text, "On ", the selected dates, "of " and
				' the selected months.
				displayText = displayText & "On " + vbCrLf + strSelectedDayEveyMonth + vbCrLf + "of " + vbCrLf + strSelectedMonth

			Case ApplyOption.SelectedDaysSelectedWeeks
				Dim strSelectedDays As String = " "
				Dim strSelectedWeek As String = " "
				Dim SelectedDaysSelectedWeeksOptions As SelectedDaysSelectedWeeks = CType(ApplyOptionsData, SelectedDaysSelectedWeeks)

				' Joins each day entry that has IsSelected set, then each such week entry below.
				For Each data As MultiSelectionOptions In SelectedDaysSelectedWeeksOptions.SelectedDays.Where(Function(_O) _O.IsSelected)
					strSelectedDays += data.Option & ", "
				Next
				strSelectedDays = strSelectedDays.RemoveLast(", ")

				For Each data As MultiSelectionOptions In SelectedDaysSelectedWeeksOptions.SelectedWeeks.Where(Function(_O) _O.IsSelected)
					strSelectedWeek += data.Option & ", "
				Next
				strSelectedWeek = strSelectedWeek.RemoveLast(", ")
				' Same five-line layout as the dates-and-months case, with the selected days and
				' weeks in place of dates and months.
				displayText = displayText & "On " + vbCrLf + strSelectedDays + vbCrLf + "of " & vbCrLf + strSelectedWeek

			Case ApplyOption.SelectedWeeksEveyMonth
				Dim strSelectedWeeksEveryMonth As String = " "
				Dim SelectedWeeksEveyMonthOptions As SelectedWeeksEveyMonth = CType(ApplyOptionsData, SelectedWeeksEveyMonth)
				' Joins each week entry that has IsSelected set.
				For Each data As MultiSelectionOptions In SelectedWeeksEveyMonthOptions.SelectedWeeks.Where(Function(_O) _O.IsSelected)
					strSelectedWeeksEveryMonth += data.Option & ", "
				Next

				strSelectedWeeksEveryMonth = strSelectedWeeksEveryMonth.RemoveLast(", ")
				' Two spaces follow "On" here, unlike the other cases; the lines are the type
				' text, "On  ", the weeks and "every month".
				displayText = displayText & "On  " + vbCrLf + strSelectedWeeksEveryMonth + vbCrLf + "every month"

			Case ApplyOption.SelectedWeeksSelectedMonths
				Dim strSelectedDayEveyWeek As String = " "
				Dim strSelectedMonth As String = " "
				Dim SelectedWeeksSelectedMonthsOptions As SelectedWeeksSelectedMonths = CType(ApplyOptionsData, SelectedWeeksSelectedMonths)
				' Joins each week entry that has IsSelected set, then each such month entry below.
				For Each data As MultiSelectionOptions In SelectedWeeksSelectedMonthsOptions.SelectedWeeks.Where(Function(_O) _O.IsSelected)
					strSelectedDayEveyWeek += data.Option & ", "
				Next
				strSelectedDayEveyWeek = strSelectedDayEveyWeek.RemoveLast(", ")


				For Each data As MultiSelectionOptions In SelectedWeeksSelectedMonthsOptions.SelectedMonths.Where(Function(_O) _O.IsSelected)
					strSelectedMonth += data.Option & ", "
				Next
				strSelectedMonth = strSelectedMonth.RemoveLast(", ")

				' Same five-line layout, with the selected weeks before "of " and the selected
				' months after it.
				displayText = displayText & "On " + vbCrLf + strSelectedDayEveyWeek + vbCrLf + "of " + vbCrLf + strSelectedMonth

			Case ApplyOption.SelectedMonths
				Dim strSelectedMonth As String = " "
				Dim SelectedMonthsOptions As SelectedMonths = CType(ApplyOptionsData, SelectedMonths)
				' Joins each month entry that has IsSelected set.
				For Each data As MultiSelectionOptions In SelectedMonthsOptions.SelectedMonths.Where(Function(_O) _O.IsSelected)
					strSelectedMonth += data.Option + ", "
				Next
				strSelectedMonth = strSelectedMonth.RemoveLast(",")

				' The result has three lines: the type text, "On every " and the selected months.
				displayText = displayText & "On every " + vbCrLf + strSelectedMonth


		End Select
		Return displayText

	End Function

End Class

''' <summary>
''' Reads the attributes of the apply-options XML: the value of an element's attribute, or of the
''' first element's attribute in a sequence; Nothing when there is no such attribute.
''' </summary>
Public Module ApplyOptionsXmlExtensions

    <System.Runtime.CompilerServices.Extension()>
    Public Function AttributeValue(Element As XElement, Name As String) As String
        ' The check on Element lets the loader pass the result of indexing an empty Descendants
        ' sequence, which is Nothing, and get Nothing back instead of an exception.
        If Element Is Nothing OrElse Element.Attribute(Name) Is Nothing Then Return Nothing
        Return Element.Attribute(Name).Value
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function AttributeValue(Elements As IEnumerable(Of XElement), Name As String) As String
        ' Attributes gathers the named attribute from each element in turn, so this returns the
        ' first value found and skips elements that lack the attribute. An empty sequence, or no
        ' element with that attribute, gives Nothing.
        Return Elements.Attributes(Name).Select(Function(_Attribute) _Attribute.Value).FirstOrDefault()
    End Function

    ''' <summary>The apply options read from the XML as a list of T (the form the loaders call, naming the type).</summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ToList(Of T)(Items As IEnumerable(Of MultiSelectionOptions)) As List(Of T)
        ' Cast converts each option to T, and ToList enumerates at once, so an item that is not a
        ' T throws InvalidCastException here rather than later. With T as MultiSelectionOptions,
        ' as the loader uses it, the items pass through unchanged.
        Return Items.Cast(Of T)().ToList()
    End Function

End Module
