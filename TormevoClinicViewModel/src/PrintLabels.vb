' Lets the user turn a list of mailing labels into a printable PDF on a chosen label sheet, or
' export the addresses to a CSV file. The constructors store the incoming list, and initialization
' loads the sheet types and derives a display copy with long names shortened. Choosing a sheet
' type through its command fills the row and column pick lists and the sheet dimensions. Printing
' later reads those values, so that command has to run before a print. Printing validates the
' three selections, renders the PDF and opens it in the default viewer; print and export then
' close the popup and clear the dirty flag.
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Text
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Tormevo.Framework
Imports Tormevo.Model

#Region " Class PrintLabels "

''' <summary>Print Address Labels</summary>
Public Class PrintLabels
	Inherits ViewModelBase

#Region " Class Members "

	''' <summary>
	''' Page margins, label size, gaps and the across and down counts are filled by
	''' SetLabelTypeDimensions from the chosen sheet type; OnPrint hands width, height, left and
	''' bottom margin, horizontal gap and both counts on to PDFLabels.
	''' </summary>
	Private m_TopMargin, m_BottomMargin, m_RightMargin, m_LeftMargin As Single
	Private m_MaximumColumns As Integer = 3
	Private m_MaximumRows As Integer = 10
	Private m_HorizontalSpace As Integer = 9
	Private m_VerticalSpace As Integer = 0
	Private m_HorizontalGap, m_VerticalGap As Single
	Private m_LabelTopMargin, m_LabelLeftMargin, m_LabelBottomMargin, m_LabelRightMargin As Single
	Private m_TruncationCount As Integer = 0
	Private m_ShowPopup As Boolean
	Private m_ObjType As Object
	''' <summary>
	''' Name handed to PDFLabels together with the labels; the bytes it returns are then written to
	''' isolated storage with a .pdf extension.
	''' </summary>
	Private PDFFile As String = "MailingLabels.pdf"
	Private m_LabelType As LabelType
	Private m_LabelWidth, m_LabelHeight As Single
	Private m_Hoizontal, m_Vertical As Integer
	Private m_NextTop As List(Of NextTop)
	Private m_SelectedNextTop As NextTop
	Private m_NextAcross As List(Of NextAcross)
	Private m_SelectedNextAcross As NextAcross
	Private m_LabelsDown As Integer
	Private m_LabelsAcross As Integer
	Private m_StartRow As Integer = 1
	Private m_StartCol As Integer = 1
	Private m_Count As Integer
	Private m_PIndex As Integer
	Private m_CSZ As String
	Private m_PrintLabelType As List(Of Lookup.PrintLabelType)
	Private m_SelectedPrintLabelType As Lookup.PrintLabelType
	''' <summary>
	''' m_OrigMailingLabels keeps the list as passed in and feeds both the PDF and the CSV;
	''' m_MailingLabels is the shortened display copy from CheckLabelNameTruncation, with one entry
	''' per original in the same order.
	''' </summary>
	Private m_OrigMailingLabels, m_MailingLabels As List(Of MailingLabel)
	Private m_MailingLabel, m_CurrentLabel As MailingLabel

#End Region

#Region " Events "

	Public Event PrintButtonPressed()
	Public Event CancelButtonPressed()

#End Region

#Region " Properties "

	Public Property ShowPopup() As Boolean
		Get
			Return Me.m_ShowPopup
		End Get
		Set(ByVal value As Boolean)
			Me.m_ShowPopup = value
			Me.RaisePropertyChanged("ShowPopup")
		End Set
	End Property

	Public Property MailingLabels() As List(Of MailingLabel)
		Get
			Return Me.m_MailingLabels
		End Get
		Set(ByVal value As List(Of MailingLabel))
			Me.m_MailingLabels = value
			Me.RaisePropertyChanged("MailingLabels")
		End Set
	End Property

	Public Property MailingLabel() As MailingLabel
		Get
			Return (Me.m_MailingLabel)
		End Get
		Set(ByVal value As MailingLabel)
			Me.m_MailingLabel = value
			Me.RaisePropertyChanged("MailingLabel")
		End Set
	End Property

#Region "Print Labels view Combo Box"

	Public Property PrintLabelTypes() As List(Of Lookup.PrintLabelType)
		Get
			Return m_PrintLabelType
		End Get
		Set(ByVal value As List(Of Lookup.PrintLabelType))
			m_PrintLabelType = value
			RaisePropertyChanged("PrintLabelTypes")
		End Set
	End Property


	''' <summary>
	''' Setting a selection validates it at once, so a cleared choice shows its error before Print
	''' is pressed, and it marks the page dirty.
	''' </summary>
	Public Property SelectedPrintLabelType() As Lookup.PrintLabelType
		Get
			Return m_SelectedPrintLabelType
		End Get
		Set(value As Lookup.PrintLabelType)
			m_SelectedPrintLabelType = value
			Validate("SelectedPrintLabelType")
			RaisePropertyChanged("SelectedPrintLabelType")
			Me.PageIsDirty = True
		End Set
	End Property

#End Region


	Public Property NextAcrossList() As List(Of NextAcross)
		Get
			Return m_NextAcross
		End Get
		Set(ByVal value As List(Of NextAcross))
			m_NextAcross = value
			RaisePropertyChanged("NextAcrossList")
		End Set
	End Property

	Public Property SelectedNextAcross() As NextAcross
		Get
			Return m_SelectedNextAcross
		End Get
		Set(value As NextAcross)
			m_SelectedNextAcross = value
			Validate("SelectedNextAcross")
			RaisePropertyChanged("SelectedNextAcross")
			Me.PageIsDirty = True
		End Set
	End Property

	Public Property NextTopList() As List(Of NextTop)
		Get
			Return m_NextTop
		End Get
		Set(ByVal value As List(Of NextTop))
			m_NextTop = value
			RaisePropertyChanged("NextTopList")
		End Set
	End Property

	Public Property SelectedNextTop() As NextTop
		Get
			Return m_SelectedNextTop
		End Get
		Set(value As NextTop)
			m_SelectedNextTop = value
			Validate("SelectedNextTop")
			RaisePropertyChanged("SelectedNextTop")
			Me.PageIsDirty = True
		End Set
	End Property

	''' <summary>
	''' Counts labels whose name or contact line was cut in CheckLabelNameTruncation; each truncated
	''' label adds one and the count is never reset.
	''' </summary>
	Public Property TruncationCount() As Integer
		Get
			Return Me.m_TruncationCount
		End Get
		Set(ByVal value As Integer)
			Me.m_TruncationCount = value
			Me.RaisePropertyChanged("TruncationCount")
		End Set
	End Property

#End Region

#Region " Public Methods "

	Public Sub New()
		Initialize()
	End Sub


	''' <summary>
	''' Only the single-label property is set here; m_OrigMailingLabels stays Nothing, so
	''' MailingLabels starts empty.
	''' </summary>
	Public Sub New(ByVal MailingLabel As MailingLabel)
		Me.MailingLabel = MailingLabel

		Initialize()
	End Sub

	Public Sub New(ByVal MailingLabels As List(Of MailingLabel))
		Me.m_OrigMailingLabels = MailingLabels
		Initialize()
	End Sub

	''' <summary>
	''' objType picks the CSV layout in CreateCSVFile: any non-Nothing value makes rows use the
	''' stored state abbreviation, and only a CommunicationQueue adds a header row.
	''' </summary>
	Public Sub New(ByVal MailingLabels As List(Of MailingLabel), ByVal objType As Object)
		Me.m_OrigMailingLabels = MailingLabels
		m_ObjType = objType
		Initialize()
	End Sub

#End Region

#Region " Commands "

	''' <summary>
	''' Every read of these command properties builds a new RelayCommand around its handler.
	''' </summary>
	Public ReadOnly Property BPCancelCommand() As ICommand
		Get
			Return New RelayCommand(AddressOf OnCancel)
		End Get
	End Property

	Public ReadOnly Property ExportCommand() As ICommand
		Get
			Return New RelayCommand(AddressOf OnExport)
		End Get
	End Property

	Public ReadOnly Property PrintCommand() As ICommand
		Get
			Return New RelayCommand(AddressOf OnPrint)
		End Get
	End Property

	Public ReadOnly Property PrintLabelTypeChangeCommand() As ICommand
		Get
			Return New RelayCommand(AddressOf OnPrintLabelTypeChange)
		End Get
	End Property

#End Region

#Region " Private Methods "

	Private Sub Initialize()
		Me.HelpLink = Help.PrintExport_Labels
		Me.PrintLabelTypes = Lookup.PrintLabelType.GetPrintLabelTypes
		' CheckLabelNameTruncation walks m_OrigMailingLabels, which the list constructors set
		' first. With no list set, MailingLabels starts empty.
		MailingLabels = CheckLabelNameTruncation(m_OrigMailingLabels)
	End Sub

	''' <summary>
	''' CancelButtonPressed is raised before the status message and the popup close, so handlers run
	''' while the popup is still shown.
	''' </summary>
	Private Sub OnCancel(ByVal NavigateTo As Object)
		RaiseEvent CancelButtonPressed()
		PostStatusMessage(StringTable.PrintLabels.InformationalMessages.PrintLabelsCancelled)
		Me.ShowPopup = False
		Me.PageIsDirty = False
	End Sub

	Private Sub OnExport(ByVal param As Object)
		Dim saveFileDialog1 As New System.Windows.Forms.SaveFileDialog()

		' Set options for the dialog box
		With saveFileDialog1
			.DefaultExt = "csv"
			' The default name pads month and day to two digits and then appends the year, so
			' month 3 and day 7 give 0307 followed by the year and _MaillingList.
			.FileName = Today.Month.ToString("00") & Today.Day.ToString("00") & Today.Year.ToString & "_MaillingList"
			.Filter = "CSV files (*.csv)|*.csv|All files (*.*)|*.*"
			.FilterIndex = 1
			.OverwritePrompt = True
			.Title = "Create File"
		End With

		' Only an OK result writes the file; any other result posts the cancelled message. In both
		' cases the summary, popup and dirty flag are reset afterwards.
		If saveFileDialog1.ShowDialog = System.Windows.Forms.DialogResult.OK Then
			Try
				CreateCSVFile(saveFileDialog1.FileName)
				PostStatusMessage(StringTable.PrintLabels.InformationalMessages.ExportLabelsSuccess)
			Catch ex As Exception
				' An export failure is logged, any partial file is removed and a warning is
				' posted before the popup closes.
				Logging.ExceptionLog.AddEntry("CSV Export Error", ex)
				' The delete has its own handler, so a failure to delete does not replace the
				' export error that is posted next.
				Try
					IO.File.Delete(saveFileDialog1.FileName)
				Catch
				End Try
				PostStatusMessage(ex.Message, Events.StatusMessageTypeEnum.Warning)
				Beep()
			End Try
		Else
			PostStatusMessage(StringTable.PrintLabels.InformationalMessages.ExportLabelsCancelled)
		End If

		Me.IsValidationErrorSummaryVisible = False
		Me.ShowPopup = False
		Me.PageIsDirty = False
	End Sub

	Private Sub OnPrint(ByVal param As Object)


		If Not ValidForm() Then
			Return
		End If

		' Turns the 1-based row and column picks into a 1-based starting slot counted row by row:
		' with 3 across, row 2 column 3 gives 2*3-(3-3)=6 and row 1 column 1 gives 3-2=1.
		' m_LabelsAcross comes from SetLabelTypeDimensions, so the sheet type command must have
		' run first.
		Dim pIndex As Integer = SelectedNextTop.Row * m_LabelsAcross - (m_LabelsAcross - SelectedNextAcross.Column)

		Dim PDFLabels As New PDFLabels(pIndex, m_LabelType, m_LabelsAcross, m_LabelsDown, m_LabelHeight, m_LabelWidth, m_LeftMargin, m_BottomMargin, m_HorizontalGap, m_OrigMailingLabels, PDFFile)

		Dim PrintSucces As Boolean = True
		' When PDFLabels reports a bad status nothing is opened and no message is posted, but the
		' popup still closes below.
		If PDFLabels.StatusGood Then
			Try

				Dim isoStore As IsolatedStorageFile = FileStorage.GetIsolatedStorageFile()
				Dim pd As PrintDialog = VendorCommunication.GetPrintDialog()
				If IsNothing(pd) Then
					' With no print dialog, Exit Try skips opening the PDF. PrintSucces is
					' cleared, so the success message below is not posted.
					PrintSucces = False
					Exit Try
				End If
				Dim printQueue As Printing.PrintQueue = pd.PrintQueue

				'Write the bytes to a temp location from where it can be viewed
				Dim localFile As String
				Dim fs As New FileStorage()

				' Copies the PDF bytes into isolated storage and returns the path that is then
				' opened.
				localFile = fs.ImportBytesToIsolatedStorageFile(PDFLabels.PDFFileBytes, ".pdf")
				' A viewer failure is logged and shown as a warning but leaves PrintSucces set, so
				' the success message still follows.
				Try
					'Open Document with the default PDF application.
					RawPrinterHelper.OpenToPrintDocument(localFile)
				Catch ex As Exception
					Logging.ExceptionLog.AddEntry("PDF Preview Error", ex)
					PostStatusMessage(StringTable.ConfigurationSettings.ErrorMessages.ErrorDisplayingPDF, Events.StatusMessageTypeEnum.Warning)
				End Try


			Catch ex As Exception
				' Any other failure from storage or the dialog lookup is rethrown; that skips the
				' status message and leaves the popup open.
				Throw ex
			End Try

			If PrintSucces Then
				PostStatusMessage(StringTable.PrintLabels.InformationalMessages.PrintLabelsSuccess)
			End If
		End If

		Me.ShowPopup = False
		Me.PageIsDirty = False
	End Sub

	Private Sub OnPrintLabelTypeChange(ByVal param As Object)
		' With no selection the pick lists, dimensions and label type keep whatever they held
		' before.
		If Me.SelectedPrintLabelType IsNot Nothing Then
			NextAcrossList = GetNextAcrossList(SelectedPrintLabelType.NextAcrossList)
			NextTopList = GetNextTopList(SelectedPrintLabelType.NextTopList)
			SetLabelTypeDimensions()
			m_LabelType = SelectedPrintLabelType.LabelType
		End If
	End Sub

	''' <summary>
	''' Reads the sheet type's comma-separated strings by position: width and height; top, bottom,
	''' left and right margins; horizontal and vertical gap; then label top and bottom and label
	''' left and right margins. A string with fewer pieces than the indexes read throws
	''' ArgumentOutOfRangeException.
	''' </summary>
	Private Sub SetLabelTypeDimensions()

		m_LabelsAcross = SelectedPrintLabelType.LabelsAcross
		m_LabelsDown = SelectedPrintLabelType.LabelsDown
		Dim vi As List(Of Integer) = New List(Of Integer)
		Dim vf As List(Of Single) = New List(Of Single)

		'set dimensions of labels
		vf = GetValueListOfFloat(SelectedPrintLabelType.LabelWidthHeight)
		m_LabelWidth = vf(0)
		m_LabelHeight = vf(1)

		'set margins for text
		vf = GetValueListOfFloat(SelectedPrintLabelType.MarginsTBLR)
		m_TopMargin = vf(0)
		m_BottomMargin = vf(1)
		m_LeftMargin = vf(2)
		m_RightMargin = vf(3)

		'set vertical and horizontal padding between labels
		vf = GetValueListOfFloat(SelectedPrintLabelType.SpacesHorizVert)
		m_HorizontalGap = vf(0)
		m_VerticalGap = vf(1)
		'set vert and horiz label margins
		vi = GetValueListOfInteger(SelectedPrintLabelType.LabelMarginsTopBottom)
		m_LabelTopMargin = vi(0)
		m_LabelBottomMargin = vi(1)

		vi = GetValueListOfInteger(SelectedPrintLabelType.LabelMarginsLeftRight)
		m_LabelLeftMargin = vi(0)
		m_LabelRightMargin = vi(1)

	End Sub

	''' <summary>
	''' Numbers the sheet type's values from 1 in list order, so values 5 and 9 become Row 1 with
	''' Value 5 and Row 2 with Value 9; OnPrint uses Row, not Value.
	''' </summary>
	Private Function GetNextTopList(ByVal NextTop As List(Of Integer)) As List(Of NextTop)
		Dim ret As New List(Of NextTop)
		Dim r As Integer = 1
		For Each i As Integer In NextTop
			ret.Add(New NextTop With {.Row = r, .Value = i})
			r += 1
		Next
		Return ret

	End Function

	''' <summary>
	''' Numbers the values from 1 in list order as Column, which OnPrint uses to find the starting
	''' slot.
	''' </summary>
	Private Function GetNextAcrossList(ByVal NextAcross As List(Of Integer)) As List(Of NextAcross)
		Dim ret As New List(Of NextAcross)
		Dim c As Integer = 1
		For Each i As Integer In NextAcross
			ret.Add(New NextAcross With {.Column = c, .Value = i})
			c += 1
		Next
		Return ret
	End Function
	''' <summary>
	''' FileMode.Create replaces an existing file. The Finally closes the writer, and with it the
	''' stream, even when a row throws.
	''' </summary>
	Private Sub CreateCSVFile(ByVal FileName As String)

		Dim named_file As IO.FileStream = New IO.FileStream(FileName, IO.FileMode.Create, IO.FileAccess.Write)
		Dim writer As IO.StreamWriter = New IO.StreamWriter(named_file)
		Try

		Dim line As StringBuilder = New StringBuilder()

		' Rows come from the original labels and skip any whose StreetAddress1 is null or empty.
		' The loops bounded by MailingLabels.Count index m_OrigMailingLabels, and both lists hold
		' the same number of entries.
		If Not IsNothing(m_ObjType) Then
			If TypeOf m_ObjType Is WicSearch Then
				For i As Integer = 0 To m_OrigMailingLabels.Count - 1
					If Not String.IsNullOrEmpty(m_OrigMailingLabels(i).MailingAddress.StreetAddress1) Then
						Dim sb As New StringBuilder
						sb = CreateAddress(m_OrigMailingLabels(i), True)
						writer.WriteLine(sb.ToString)
					End If
				Next
			ElseIf TypeOf m_ObjType Is CommunicationQueue Then
				Dim sbheader As New StringBuilder
				sbheader.Append("Title,")
				sbheader.Append("First Name,")
				sbheader.Append("Last Name,")
				sbheader.Append("Street Address1,")
				sbheader.Append("Street Address2,")
				sbheader.Append("City,")
				sbheader.Append("State,")
				sbheader.Append("ZipCode")
				writer.WriteLine(sbheader.ToString)
				For i As Integer = 0 To m_OrigMailingLabels.Count - 1
					If Not String.IsNullOrEmpty(m_OrigMailingLabels(i).MailingAddress.StreetAddress1) Then
						Dim sb As New StringBuilder
						sb = CreateAddress(m_OrigMailingLabels(i), True)
						writer.WriteLine(sb.ToString)
					End If
				Next
			Else
				For i As Integer = 0 To MailingLabels.Count - 1
					If Not String.IsNullOrEmpty(m_OrigMailingLabels(i).MailingAddress.StreetAddress1) Then
						Dim sb As New StringBuilder
						sb = CreateAddress(m_OrigMailingLabels(i), True)
						writer.WriteLine(sb.ToString)
					End If
				Next
			End If
		Else
			' Without objType, CreateAddress gets False and looks up the state abbreviation by ID
			' in ConfigurationVM.AddressStates.
			For i As Integer = 0 To MailingLabels.Count - 1
				If Not String.IsNullOrEmpty(m_OrigMailingLabels(i).MailingAddress.StreetAddress1) Then
					Dim sb As New StringBuilder
					sb = CreateAddress(m_OrigMailingLabels(i), False)
					writer.WriteLine(sb.ToString)
				End If
			Next
		End If

		Finally
		writer.Close()
		writer.Dispose()
		End Try

	End Sub

	''' <summary>
	''' Builds one CSV row in header order: title, first name, last name, street 1, street 2, city,
	''' state, zip. The text fields pass through CsvField, while state and zip are appended as they
	''' are.
	''' </summary>
	Private Function CreateAddress(ByVal TempMailLable As MailingLabel, ByVal IsDefault As Boolean) As StringBuilder

		Dim Line As StringBuilder = New StringBuilder()
		With TempMailLable
			' Name and address fields are quoted when needed and separated by a bare comma.
			Line.Append(CsvField(.ContactTitle) + ",")
			Line.Append(CsvField(.ContactFirstName) + ",")
			Line.Append(CsvField(.ContactLastName) + ",")
			Line.Append(CsvField(.MailingAddress.StreetAddress1) + ",")
			Line.Append(CsvField(.MailingAddress.StreetAddress2) + ",")
			Line.Append(CsvField(.MailingAddress.City) + ",")
			If IsDefault Then
				Line.Append(.MailingAddress.State.Abbreviation + ",")
			Else
				' FirstOrDefault gives Nothing when no state has the ID, and reading Abbreviation
				' then throws NullReferenceException, which OnExport catches as an export error.
				Line.Append(ConfigurationVM.AddressStates.Where(Function(i) i.ID = .MailingAddress.State.ID).FirstOrDefault.Abbreviation + ",")
			End If
			Line.Append(.MailingAddress.ZipCode)
		End With
		Return Line
	End Function

	''' <summary>
	''' Quotes a value only when it holds a comma, double quote, CR or LF, doubling any inner
	''' quotes: Smith, Jr becomes "Smith, Jr" and say "hi" becomes "say ""hi""". Nothing becomes an
	''' empty field.
	''' </summary>
	Private Shared Function CsvField(ByVal value As String) As String
		If value Is Nothing Then Return String.Empty
		If value.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then
			Return """" & value.Replace("""", """""") & """"
		End If
		Return value
	End Function

	''' <summary>
	''' Divides what is left of a page height of 11, after the top and bottom margins and the
	''' spacing between rows, by the row count: margins 0.5 and 0.5 with 10 rows and m_VerticalSpace
	''' 0 give (11-1-0)/10 = 1.0.
	''' </summary>
	Private Function FindLabelHeight() As Single
		Return (11 - (m_TopMargin + m_BottomMargin) - ((m_LabelsDown - 1) * m_VerticalSpace)) / m_LabelsDown
	End Function

	''' <summary>
	''' Width works the same way from 8.5, taking off the left and right margins and (across-1)
	''' times m_HorizontalSpace before dividing by the column count.
	''' </summary>
	Private Function FindLabelWidth() As Double
		Return (8.5 - (m_RightMargin + m_LeftMargin) - ((m_LabelsAcross - 1) * m_HorizontalSpace)) / m_LabelsAcross
	End Function

	''' <summary>
	''' Each piece is converted to Integer by implicit conversion, so "2,3" gives {2,3}; a
	''' non-numeric piece throws InvalidCastException.
	''' </summary>
	Private Function GetValueListOfInteger(ByVal CSV As String) As List(Of Integer)
		Dim ret As New List(Of Integer)
		For Each s As String In Split(CSV, ",", , CompareMethod.Binary)
			ret.Add(s)
		Next
		Return ret
	End Function

	''' <summary>
	''' Same as the integer version but for Single, so "2.625,1" gives {2.625,1.0}.
	''' </summary>
	Private Function GetValueListOfFloat(ByVal CSV As String) As List(Of Single)
		Dim ret As New List(Of Single)
		For Each s As String In Split(CSV, ",", , CompareMethod.Binary)
			ret.Add(s)
		Next
		Return ret
	End Function

	''' <summary>
	''' Check all the mailing contact firstnames minus the first name and see if the total Name is over 25 chars
	''' </summary>
	''' <param name="MailingLabels"></param>
	Private Function CheckLabelNameTruncation(ByVal MailingLabels As List(Of MailingLabel)) As List(Of MailingLabel)
		'check all the names
		Dim retMailingLabels As New List(Of MailingLabel)
		Dim strName As String = String.Empty
		Dim strContact As String = String.Empty
		Dim Truncated As Boolean = False

		' Reads m_OrigMailingLabels, not the parameter; when it is Nothing the result is an empty
		' list and TruncationCount is left alone.
		If m_OrigMailingLabels Is Nothing Then Return retMailingLabels

		For Each mlName As MailingLabel In m_OrigMailingLabels
			strName = String.Empty
			strContact = String.Empty
			'Name - no contact
			If mlName.Name IsNot Nothing Then
				' A Name over 25 characters keeps its first 25 and marks the label truncated.
				If mlName.Name.Length > 25 Then
					strName = mlName.Name.Substring(0, 25)
					Truncated = True
				Else
					strName = mlName.Name
					Truncated = False
				End If
			End If

			If mlName.ContactLastName IsNot Nothing Then
				' Sums the lengths of title, first and last name without the two joining spaces,
				' then cuts the spaced string: Mrs, Christopher and Montgomeryson give 3+11+13=27
				' > 25, so "Mrs Christopher Montgomeryson" becomes "Mrs Christopher Montgomer".
				' Title and first name must not be Nothing when a last name is set, or Length
				' throws.
				If mlName.ContactTitle.Length + mlName.ContactFirstName.Length + mlName.ContactLastName.Length > 25 Then
					strContact = mlName.ContactTitle + " " + mlName.ContactFirstName + " " + mlName.ContactLastName
					strContact = strContact.Substring(0, 25)
					Truncated = True
				Else
					strContact = mlName.ContactTitle + " " + mlName.ContactFirstName + " " + mlName.ContactLastName
				End If
			End If
			' A label without a Name uses the contact line as its Name and blanks the contact
			' fields; if the contact line is missing too, the Name is empty.
			If strName.Length = 0 Then
				strName = strContact
				'since Contact was bumped up to the name, set blanks
				retMailingLabels.Add(New MailingLabel With {.Truncated = Truncated,
									  .Name = strName,
									  .MailingAddress = mlName.MailingAddress,
									  .ContactTitle = String.Empty, .ContactFirstName = String.Empty, .ContactLastName = String.Empty})
			Else
				If Not Truncated Then
					retMailingLabels.Add(New MailingLabel With {.Truncated = Truncated,
										  .Name = strName,
										  .MailingAddress = mlName.MailingAddress,
										  .ContactTitle = mlName.ContactTitle, .ContactFirstName = mlName.ContactFirstName, .ContactLastName = mlName.ContactLastName})
				Else
					' A truncated label keeps title and last name but shortens the first name to
					' its initial and a period, so Christopher becomes C. and an empty first name
					' gives just a period.
					retMailingLabels.Add(New MailingLabel With {.Truncated = Truncated,
																.Name = strName,
																.MailingAddress = mlName.MailingAddress,
																.ContactTitle = mlName.ContactTitle,
																.ContactFirstName = If(Not String.IsNullOrEmpty(mlName.ContactFirstName), mlName.ContactFirstName.Substring(0, 1), String.Empty) + ".",
																.ContactLastName = mlName.ContactLastName})
				End If
			End If
			' Truncated can still be True from the name check even when the contact fit; it is
			' reset here before the next label is read.
			If Truncated Then
				TruncationCount += 1
				Truncated = False
			End If

		Next
		RaisePropertyChanged("TruncationCount")
		Return retMailingLabels

	End Function

	''' <summary>
	''' Clears earlier errors for the property and adds an Erratum when the selection is missing or
	''' the sheet type ID is 0. It then raises PropertyChanged so bound error displays refresh. Any
	''' other name only clears.
	''' </summary>
	Private Sub Validate(ByVal propertyName As String)

		ClearValidationErrors(propertyName)

		Select Case propertyName

			Case "SelectedPrintLabelType"
				If IsNothing(Me.SelectedPrintLabelType) OrElse SelectedPrintLabelType.ID = 0 Then AddValidationError(propertyName, StringTable.PrintLabels.ValidationErrorMessages.PrintLabelType, MessageType.Erratum)

			Case "SelectedNextAcross"
				If IsNothing(Me.SelectedNextAcross) Then AddValidationError(propertyName, StringTable.PrintLabels.ValidationErrorMessages.NextAcross, MessageType.Erratum)
			Case "SelectedNextTop"
				If IsNothing(Me.SelectedNextTop) Then AddValidationError(propertyName, StringTable.PrintLabels.ValidationErrorMessages.NextTop, MessageType.Erratum)

			Case Else

		End Select

		Me.RaisePropertyChanged(propertyName)
	End Sub

	''' <summary>
	''' Runs all three checks so that every missing choice is flagged at once, shows the summary
	''' when any fails, and returns the base IsValid.
	''' </summary>
	Private Function ValidForm() As Boolean
		Validate("SelectedPrintLabelType")
		Validate("SelectedNextAcross")
		Validate("SelectedNextTop")
		Me.IsValidationErrorSummaryVisible = Not IsValid
		Return IsValid

	End Function

	''' <summary>
	''' Wraps the value in single quotes without escaping quotes inside it: abc becomes 'abc' and
	''' Nothing becomes ''.
	''' </summary>
	Public Shared Function AddQuotesToString(ByVal value As String) As String
		Return "'" & value & "'"

	End Function


#End Region

End Class

#End Region

#Region "class NextDown"
''' <summary>
''' One choice of starting row: Row is the 1-based position that OnPrint multiplies by the labels
''' across, and Value is the matching entry from the sheet type.
''' </summary>
Public Class NextTop
	Public Property Row As Integer
	Public Property Value As Integer
End Class
#End Region
#Region "class NextAcross"
''' <summary>
''' One choice of starting column: Column is the 1-based position OnPrint uses for the starting
''' slot, and Value is the sheet type's entry.
''' </summary>
Public Class NextAcross
	Public Property Column As Integer
	Public Property Value As Integer
End Class

#End Region
#Region "class MailingLabel"
''' <summary>
''' One label entry. Truncated is set on the display copies by CheckLabelNameTruncation; the CSV
''' reads the title, names and MailingAddress fields.
''' </summary>
Public Class MailingLabel

	Public Property Truncated As Boolean = False
	Public Property Name As String
	Public Property MailingAddress As Address
	Public Property ContactTitle As String
	Public Property ContactFirstName As String
	Public Property ContactLastName As String

        Public Property ParentGuardian1 As Object

        Public Property PhysicalAddress As Object
End Class

#End Region
