' Turns food instruments into printable check Instrument records, each a set of named text fields
' plus MICR account, routing and instrument numbers.
' CreateInstrumentsForFoodInstrumentsAndCashValueVouchers and
' CreateInstrumentsForForcePayFoodInstruments each build a field dictionary and wrap it with
' CreateInstrument. They then stamp MICR data from SystemConfiguration.Current and drop fields
' named in the caller's exclusion lists. Food checks and vouchers then pass through
' TrimItemDescriptions, which measures each value with System.Drawing against print widths from
' PrintHelper and cuts anything too wide. Force-pay checks are not trimmed.
Imports Tormevo.Model

Public Class InstrumentHelper

#Region "CheckHelpers"

    ''' <summary>
    ''' One printed row of a food check. The long-description splitter can produce a continuation
    ''' row whose Quantity and UOM are empty strings.
    ''' </summary>
    Private Class CheckPrintLine
        Public FoodDescription As String
        Public Quantity As String
        Public UOM As String
    End Class

    ''' <summary>
    ''' Builds at most one Instrument per input food instrument. Instruments with no detail rows are
    ''' skipped unless they come from a manual template. GroupID is copied onto every Instrument
    ''' built. The three exclusion lists name field keys to remove after the fields are built.
    ''' </summary>
    Public Shared Function CreateInstrumentsForFoodInstrumentsAndCashValueVouchers(
            instruments As List(Of FoodInstrument),
            WICID As String,
            GroupID As Integer,
            clinic As Model.Clinic,
            cvvFieldExclusionList As List(Of String),
            fiFieldExclusionList As List(Of String),
            mfiFieldExclusionList As List(Of String),
            checkDateFormat As String) As List(Of Instrument)

        Dim result As New List(Of Instrument)()

        For Each instrument As FoodInstrument In instruments
            ' A ManualTemplateID of zero or less counts the same as no template.
            Dim IsManual As Boolean = instrument.ManualTemplateID.HasValue AndAlso instrument.ManualTemplateID.Value > 0
            ' These two dates are passed to QuantityString. A missing first use date falls back to
            ' today, and a missing issued date falls back to now.
            Dim fiFirstUseDate = If(instrument.FirstUseDate, TormevoDate.Today)
            Dim fiLastUseDate = If(instrument.IssuedDate, TormevoDateTime.Now)
            ' Only this check decides whether an Instrument is built, so the result can be shorter
            ' than the input list.
            If (instrument.FoodInstrumentDetails.Any OrElse IsManual) Then
                Dim fields As New Dictionary(Of String, String)
                AddCommonFields(instrument, WICID, clinic, fields, checkDateFormat)
                ' If any detail is a fruit and vegetable cash value item, the whole instrument
                ' becomes a voucher. Only the first such detail's quantity is printed, and no Item
                ' rows are written for the other details.
                Dim IsCashValue As Boolean = instrument.FoodInstrumentDetails.Where(
                    Function(item) item.FoodSubcategory.IsFruitAndVegetablesCashValue).Any
                If IsCashValue Then
                    Dim itm As FoodInstrumentDetail = instrument.FoodInstrumentDetails.Where(
                        Function(item) item.FoodSubcategory.IsFruitAndVegetablesCashValue).FirstOrDefault

                    fields.Add("ProgramSite", GetProgramSite(clinic))
                    ' The voucher carries a single CashValue field instead of numbered Item rows.
                    fields.Add("CashValue", itm.QuantityString(fiFirstUseDate, fiLastUseDate))
                    fields.Add("FirstUseDate2", If(instrument.FirstUseDate.HasValue, instrument.FirstUseDate.Value.ToString(checkDateFormat), String.Empty))
                    fields.Add("SerialNumber2", instrument.SerialNumber.ToString)

                    Dim instr = CreateInstrument(If(IsManual,
                                                    InstrumentType.MnlCashValueVoucher,
                                                    InstrumentType.CashValueVoucher), GroupID, fields)

                    ' MICR data lives on Instrument properties, not in Fields, so the exclusion
                    ' filter below cannot remove it.
                    AddMicrDataToInstrument(instr, instrument.SerialNumber.ToString())
                    ' The filter builds a new dictionary without the excluded keys. It runs after
                    ' every field has been added, so a key can be excluded whichever step added
                    ' it.
                    instr.Fields = instr.Fields.Where(Function(kvp) Not cvvFieldExclusionList.Contains(kvp.Key)).ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value)
                    If IsManual Then
                        ' Manual vouchers get a second filter on top of the voucher list, so a key
                        ' is removed if either list names it.
                        instr.Fields = instr.Fields.Where(Function(kvp) Not mfiFieldExclusionList.Contains(kvp.Key)).ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value)
                    End If
                    ' Trimming runs after filtering, so excluded fields are never measured.
                    TrimItemDescriptions(instr)
                    result.Add(instr)
                Else
                    ' The row counter runs across all details of the instrument, not per detail.
                    ' For example, if the first detail yields one row and the second yields a
                    ' split description of two rows, the keys are ItemDescription1,
                    ' ItemDescription2 and ItemDescription3.
                    Dim sortOrder = 1
                    For Each itm As FoodInstrumentDetail In instrument.FoodInstrumentDetails
                        Dim FoodIssuanceAggregations As IList(Of FoodIssuanceAggregation) = GetPurchaseSizes(itm)
                        Dim Lines As IList(Of CheckPrintLine) = ExtrapolateLongDescriptionsIntoMultipleRows(FoodIssuanceAggregations, fiFirstUseDate, fiLastUseDate)
                        For Each ln As CheckPrintLine In Lines
                            ' Dictionary.Add throws on a duplicate key. The counter and the fixed
                            ' keys added after this loop keep every key unique.
                            fields.Add(String.Format("ItemUOM{0}", sortOrder), ln.UOM)
                            fields.Add(String.Format("ItemQuantity{0}", sortOrder), ln.Quantity)
                            fields.Add(String.Format("ItemDescription{0}", sortOrder), ln.FoodDescription)
                            sortOrder = sortOrder + 1
                        Next
                    Next
                    fields.Add("ProgramSite", GetProgramSite(clinic))
                    fields.Add("FirstUseDate2", If(instrument.FirstUseDate.HasValue, instrument.FirstUseDate.Value.ToString(checkDateFormat), String.Empty))
                    fields.Add("SerialNumber2", instrument.SerialNumber.ToString)

                    Dim instr = CreateInstrument(If(IsManual,
                                                    InstrumentType.ManualFoodCheck,
                                                    InstrumentType.FoodCheck), GroupID, fields)

                    AddMicrDataToInstrument(instr, instrument.SerialNumber.ToString())
                    instr.Fields = instr.Fields.Where(Function(kvp) Not fiFieldExclusionList.Contains(kvp.Key)).ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value)
                    If IsManual Then
                        instr.Fields = instr.Fields.Where(Function(kvp) Not mfiFieldExclusionList.Contains(kvp.Key)).ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value)
                    End If
                    TrimItemDescriptions(instr)
                    result.Add(instr)
                End If

            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Builds a single check that pays a vendor for a food instrument. The list it returns always
    ''' holds exactly one Instrument.
    ''' </summary>
    Public Shared Function CreateInstrumentsForForcePayFoodInstruments(ForcePayFoodInstrument As FoodInstrument,
                             VendorNumber As String,
                             VendorName As String,
                             VendorAddress As Address,
                             PayExactly As Decimal,
                             PaymentForFIList As String,
                             Notes As String,
                             FieldExclusionList As List(Of String),
                             CheckDateFormat As String) As List(Of Instrument)

        Dim result As New List(Of Instrument)()

        Dim fields As New Dictionary(Of String, String)
        fields.Add("FirstUseDate1", If(ForcePayFoodInstrument.FirstUseDate.HasValue,
                                       ForcePayFoodInstrument.FirstUseDate.Value.ToString(CheckDateFormat),
                                       String.Empty))
        fields.Add("LastUseDate1", If(ForcePayFoodInstrument.LastUseDate.HasValue,
                                      ForcePayFoodInstrument.LastUseDate.Value.ToString(CheckDateFormat),
                                      String.Empty))

        fields.Add("SerialNumber2", ForcePayFoodInstrument.SerialNumber.ToString)

        ' A missing vendor number or name prints as an empty field, not as a missing key.
        fields.Add("VendorNumber", If(VendorNumber IsNot Nothing, VendorNumber, String.Empty))
        fields.Add("PayToName", If(VendorName IsNot Nothing, VendorName, String.Empty))
        If VendorAddress IsNot Nothing Then
            fields.Add("PayToAddress1", String.Format("{0} {1}",
                                                      VendorAddress.StreetAddress1,
                                                      If(VendorAddress.StreetAddress2 IsNot Nothing,
                                                         VendorAddress.StreetAddress2, String.Empty)))
            fields.Add("PayToAddress2", String.Format("{0} {1} {2}",
                                                      VendorAddress.City,
                                                      VendorAddress.State.Abbreviation,
                                                      VendorAddress.ZipCode))
        Else
            fields.Add("PayToAddress1", String.Format("{0} {1}", String.Empty, String.Empty))
            fields.Add("PayToAddress2", String.Format("{0} {1} {2}", String.Empty, String.Empty, String.Empty))
        End If

        ' F2 always gives two decimals, so 12.5 prints as "12.50".
        fields.Add("PayExactly", PayExactly.ToString("F2"))
        fields.Add("PaymentForFI", PaymentForFIList)
        fields.Add("Notes", Notes)

        ' Labels are in the database query template and not in the check template
        fields.Add("PayToLabel", String.Empty)
        fields.Add("VendorLabel", String.Empty)
        fields.Add("PaymentForFILabel", String.Empty)

        ' Force-pay checks are not in a group and always get group 0.
        Dim instr = CreateInstrument(InstrumentType.ForcePay, 0, fields)

        AddMicrDataToInstrument(instr, ForcePayFoodInstrument.SerialNumber.ToString())

        ' Only the one exclusion list applies here. The result is not passed through
        ' TrimItemDescriptions, so these values are printed at full length.
        instr.Fields = instr.Fields.Where(Function(kvp) Not FieldExclusionList.Contains(kvp.Key)).ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value)
        result.Add(instr)

        Return result
    End Function

    ''' <summary>
    ''' Assigns the given dictionary as the Instrument's fields. Callers keep adding to or replacing
    ''' Fields afterwards.
    ''' </summary>
    Private Shared Function CreateInstrument(
                    instrumentType As InstrumentType,
                    groupId As Integer,
                    ByRef fields As Dictionary(Of String, String)) As Instrument
        Dim result As New Instrument()
        result.InstrumentType = instrumentType
        result.GroupId = groupId
        result.Fields = fields
        Return result
    End Function

    ''' <summary>
    ''' Whatever the input, this returns an empty list and builds no farmers market instruments.
    ''' </summary>
    Public Shared Function CreateInstrumentsForFarmersMarketFoodInstruments(
            instruments As List(Of FarmersMarketFoodInstrument),
            clinic As Model.Clinic) As List(Of Instrument)
        Return New List(Of Instrument)()
    End Function

    ''' <summary>
    ''' Adds the participant and date fields shared by food checks and vouchers. A null date becomes
    ''' an empty string, so the key is always present. The label and outreach message keys are added
    ''' blank, so they always exist for the exclusion and trim steps.
    ''' </summary>
    Private Shared Sub AddCommonFields(foodInstrument As FoodInstrument,
                                   WICID As String,
                                   clinic As Model.Clinic,
                                   ByRef fields As Dictionary(Of String, String),
                                   checkDateFormat As String)

        fields.Add("ParticipantNumberLabel", String.Empty)
        fields.Add("ParticipantNumber", WICID)
        fields.Add("ParentGuardianName1", foodInstrument.PrintName)
        fields.Add("FirstUseDate1", If(foodInstrument.FirstUseDate.HasValue,
                                       foodInstrument.FirstUseDate.Value.ToString(checkDateFormat),
                                       String.Empty))
        fields.Add("LastUseDate1", If(foodInstrument.LastUseDate.HasValue,
                                      foodInstrument.LastUseDate.Value.ToString(checkDateFormat),
                                      String.Empty))

        fields.Add("OutreachMessage", String.Empty)

    End Sub

    ''' <summary>
    ''' Uses the clinic's loaded LocalAgency when present. Otherwise it looks up the agency by
    ''' LocalAgencyID among all agencies, and returns an empty string if none matches.
    ''' </summary>
    Private Shared Function GetAgencyName(
            clinicItem As Model.Clinic) As String

        Dim result As String = String.Empty
        If clinicItem.LocalAgency IsNot Nothing Then
            result = clinicItem.LocalAgency.LocalAgencyName
        Else
            Dim val = Model.Clinic.GetAllLocalAgencies.Where(Function(item) item.ID = clinicItem.LocalAgencyID).FirstOrDefault()
            result = If(val IsNot Nothing, val.LocalAgencyName, String.Empty)
        End If
        Return result
    End Function
#End Region

    ''' <summary>
    ''' Formats "agency/clinic" from the agency's zero-padded alternate ID and the clinic's
    ''' truncated alternate ID. The agency comes from the clinic or from a lookup by ID. If neither
    ''' finds one, the program site is an empty string.
    ''' </summary>
    Private Shared Function GetProgramSite(
        clinicItem As Model.Clinic) As String

        Dim result As String = String.Empty
        If clinicItem.LocalAgency IsNot Nothing Then
            result = String.Format("{0}/{1}", clinicItem.LocalAgency.GetAlternateIDByPadLeftZero, clinicItem.GetClinicAlternateIDByTruncatingLocalAgencyAlternateID)
        Else
            Dim localAgency = Model.Clinic.GetAllLocalAgencies.Where(Function(item) item.ID = clinicItem.LocalAgencyID).FirstOrDefault()
            If localAgency IsNot Nothing Then
                result = String.Format("{0}/{1}", localAgency.GetAlternateIDByPadLeftZero, clinicItem.GetClinicAlternateIDByTruncatingLocalAgencyAlternateID)
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Formula is always counted in cans, whatever its configured unit of measure. A null or-option
    ''' selection is treated as not selected. The subcategory then splits the quantity into purchase
    ''' sizes.
    ''' </summary>
    Public Shared Function GetPurchaseSizes(detailItem As FoodInstrumentDetail) As IList(Of FoodIssuanceAggregation)
        Dim UOM As String = If(detailItem.FoodSubcategory.IsFormula, "Can", detailItem.FoodSubcategory.UnitOfMeasure.Name)
        Dim IsOrOption As Boolean = If(detailItem.IsOrOptionSelected.HasValue, detailItem.IsOrOptionSelected.Value, False)
        Return detailItem.FoodSubcategory.ConvertToFoodPurchaseSize(detailItem.Quantity, UOM, IsOrOption)
    End Function

    ''' <summary>
    ''' Makes one print row per purchase size, splitting descriptions longer than 50 characters at
    ''' the last space in their first 50. Example: if that space is at index 44, row one holds
    ''' characters 0 to 43 with the UOM and quantity. Row two holds everything from index 45 on,
    ''' with blank UOM and quantity, and the space itself is dropped.
    ''' </summary>
    Private Shared Function ExtrapolateLongDescriptionsIntoMultipleRows(Input As IList(Of FoodIssuanceAggregation),
                                                                        AsOfDate As Date,
                                                                        IssueDate As Date) As IList(Of CheckPrintLine)
        Dim Results As New List(Of CheckPrintLine)
        For Each FoodIssuanceAggregation As FoodIssuanceAggregation In Input
            If FoodIssuanceAggregation.FoodSubCategoryDescription.Length <= 50 Then
                Dim Line As New CheckPrintLine()
                Line.FoodDescription = FoodIssuanceAggregation.FoodSubCategoryDescription
                Line.UOM = FoodIssuanceAggregation.UoM
                Line.Quantity = FoodIssuanceAggregation.QuantityString(AsOfDate, IssueDate)
                Results.Add(Line)
            Else
                Dim LastSpaceIndex As Integer
                LastSpaceIndex = FoodIssuanceAggregation.FoodSubCategoryDescription.Substring(0, 50).LastIndexOf(" "c)
                Dim Description1 As String = FoodIssuanceAggregation.FoodSubCategoryDescription.Substring(0, LastSpaceIndex)
                Dim Description2 As String = FoodIssuanceAggregation.FoodSubCategoryDescription.Substring(LastSpaceIndex + 1)
                Dim Line1 As New CheckPrintLine()
                Line1.FoodDescription = Description1
                Line1.UOM = FoodIssuanceAggregation.UoM
                Line1.Quantity = FoodIssuanceAggregation.QuantityString(AsOfDate, IssueDate)
                Results.Add(Line1)
                Dim Line2 As New CheckPrintLine()
                Line2.FoodDescription = Description2
                Line2.UOM = ""
                Line2.Quantity = ""
                Results.Add(Line2)
            End If
        Next
        Return Results
    End Function

    ''' <summary>
    ''' The account and routing numbers come from the shared configuration, so every instrument gets
    ''' the same values. Only the instrument number differs, taken from each food instrument's
    ''' serial number.
    ''' </summary>
    Private Shared Sub AddMicrDataToInstrument(ByRef instrument As Instrument, instrumentNumber As String)
        instrument.AccountNumber = SystemConfiguration.Current.CheckAccountNumber.ToString
        instrument.RoutingNumber = SystemConfiguration.Current.CheckRoutingNumber.ToString
        instrument.InstrumentNumber = instrumentNumber
    End Sub

    ''' <summary>
    ''' Non-Item fields are each measured against the formatting entry for their own key. Item
    ''' fields are handled below.
    ''' </summary>
    Private Shared Sub TrimItemDescriptions(ByRef instrument As Instrument)
        Dim NewFields As New Dictionary(Of String, String)
        Dim HasChanges As Boolean

        ' Every non-Item key is added to NewFields, so the rebuilt dictionary still holds all
        ' keys.
        For Each Field In instrument.Fields.Where(Function(item) item.Key.StartsWith("Item") = False)

            Dim FormattingData As PositionFormatData = PrintHelper.GetPositionAndFormattingDataByInstrumentTypeAndFieldName(instrument.InstrumentType, Field.Key)

            Dim NewFieldText As String = TrimItemDescriptions(Field, FormattingData)
            NewFields.Add(Field.Key, NewFieldText)

            If Field.Value IsNot Nothing AndAlso Not Field.Value.Equals(NewFieldText) Then
                HasChanges = True
            End If

        Next

        Dim ItemFields = instrument.Fields.Where(Function(item) item.Key.StartsWith("Item"))
        If ItemFields IsNot Nothing AndAlso ItemFields.Any Then

            ' All item descriptions share a single column-width entry instead of having one per
            ' row.
            Dim DescFormattingData As PositionFormatData = PrintHelper.GetPositionAndFormattingDataByInstrumentTypeAndFieldName(instrument.InstrumentType, "ItemDescriptionColumnWidth")

            For Each ItemField In ItemFields

                ' Only Description keys are measured, against the ItemDescriptionColumnWidth
                ' entry. The other Item keys are copied as they are.
                If Not ItemField.Key.Contains("Description") Then
                    NewFields.Add(ItemField.Key, ItemField.Value)
                Else
                    Dim NewFieldText As String = TrimItemDescriptions(ItemField, DescFormattingData)
                    NewFields.Add(ItemField.Key, NewFieldText)

                    If ItemField.Value IsNot Nothing AndAlso Not ItemField.Value.Equals(NewFieldText) Then
                        HasChanges = True
                    End If
                End If
            Next
        End If

        ' Fields is replaced only when some value was actually shortened. Otherwise the filtered
        ' dictionary stays in place.
        If HasChanges Then
            instrument.Fields = NewFields
        End If
    End Sub

    ''' <summary>
    ''' Returns the value cut to fit FormattingData.MaxLength in 1/600-inch units. A MaxLength of
    ''' zero, or a null or empty value, means the value is returned unchanged.
    ''' </summary>
    Private Shared Function TrimItemDescriptions(Field As KeyValuePair(Of String, String),
                                                 FormattingData As PositionFormatData) As String

        If FormattingData.MaxLength <> 0 AndAlso
                Field.Value IsNot Nothing AndAlso Field.Value.Length <> 0 Then
            ''Get printed string length
            Dim FieldStringPrintWidth As Integer = GetPrintedStringLength(EnumExtensions.GetEnumFromString(FormattingData.Font, GetType(PrinterFont)),
                                                                        FormattingData.FontSize,
                                                                        EnumExtensions.GetEnumFromString(FormattingData.FontStyle, GetType(PrinterFontStyle)),
                                                                        Field.Value)

            If FieldStringPrintWidth > FormattingData.MaxLength Then
                ' The cut assumes characters are evenly wide. Example: a width of 4000 against a
                ' limit of 3000 gives 0.75. For a 40-character value, floor(0.75 × 40) keeps the
                ' first 30 characters.
                Dim SpaceForChar As Double = FormattingData.MaxLength / Convert.ToDouble(FieldStringPrintWidth)
                Dim TotalChars As Integer = Math.Floor(SpaceForChar * Field.Value.Length)
                Return Field.Value.Substring(0, TotalChars)
            End If

        End If

        Return Field.Value

    End Function

    ''' <summary>
    ''' Measures the input as it would print on the default printer's measurement graphics. The
    ''' result is its width in 1/600 of an inch.
    ''' </summary>
    Private Shared Function GetPrintedStringLength(font As PrinterFont,
                                                   fontSize As Integer,
                                                   fontStyle As PrinterFontStyle,
                                                   input As String) As Integer

        Dim objPD As New System.Drawing.Printing.PrintDocument()
        Dim objGraphics As System.Drawing.Graphics
        objGraphics = objPD.PrinterSettings.CreateMeasurementGraphics()

        ''Size printing model in pixels with one decimal precision
        Dim objFont As New Drawing.Font(EnumExtensions.GetStringValue(font),
                                        fontSize,
                                        MapPrinterFontStyleToDrawingFontStyle(fontStyle),
                                       Drawing.GraphicsUnit.Pixel)

        ' The 5000 is the layout width for MeasureString. Text measured wider than that wraps, and
        ' only the width of the widest line is reported.
        Dim PrintSizeInPixels As Drawing.SizeF = objGraphics.MeasureString(input, objFont, 5000)

        ' Convert the measured width to units of 1/600 of an inch
        ' (72 logical units per inch)
        ' Only the width is needed, so the variable is named WidthRestrictionInPixels

        Dim WidthRestrictionInPixels As Integer = System.Convert.ToInt32(PrintSizeInPixels.Width / 72.0F * 600.0F)
        ' The font, graphics and print document are disposed in reverse order of creation, so no
        ' drawing handles are left open after each measurement.
        objFont.Dispose()
        objGraphics.Dispose()
        objPD.Dispose()
        Return WidthRestrictionInPixels

    End Function

    ''' <summary>
    ''' Only Italic maps to an italic drawing style. Upright and any other value measure as regular.
    ''' </summary>
    Private Shared Function MapPrinterFontStyleToDrawingFontStyle(printerFontStyle As PrinterFontStyle) As System.Drawing.FontStyle
        Select Case printerFontStyle
            Case PrinterFontStyle.Upright
                Return Drawing.FontStyle.Regular
            Case PrinterFontStyle.Italic
                Return Drawing.FontStyle.Italic
            Case Else
                Return Drawing.FontStyle.Regular
        End Select
    End Function

End Class
