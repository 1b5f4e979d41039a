' Builds printable checks for a family's food instruments and cash value vouchers, for a single
' force-pay food instrument, and for farmers market instruments, then sends them to the clinic's
' check printer. The food-instrument and force-pay paths fill tray maps, macro maps and field-name
' lists, hand them to InstrumentHelper to build instruments, and let PrintHelper lay those out
' into a Job. They then generate PCL for each printed instrument and send the job's PCL bytes raw
' to the printer. The mock-participant method turns its input into a Family and reuses the
' food-instrument path. The farmers market path instead fills the shared m_Checks list with
' CheckDocument.Check objects, pads it with voided checks, and sends the document's rendered
' string.
Imports Tormevo.Utility.Printing
Imports Tormevo.Model
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Printing
Imports System.ServiceModel.Channels
Imports System.Windows

Public Class CheckProcess

#Region "   Properties  "
    ''' <summary>
    ''' Checks built by the farmers market method, which replaces this list at the start of each
    ''' call, so it holds only the checks of the latest print.
    ''' </summary>
    Private m_Checks As ArrayList
    ''' <summary>
    ''' The constructor replaces this initial 18 with the value from the system configuration.
    ''' </summary>
    Private m_MaximumNumberofFoodItemsAllowedPerCheck As Integer = 18
#End Region

#Region "   Constructor  "
    ''' <summary>
    ''' Reads SystemConfiguration.Current, so that configuration must be available when a
    ''' CheckProcess is created.
    ''' </summary>
    Public Sub New()
        m_MaximumNumberofFoodItemsAllowedPerCheck = Tormevo.Model.SystemConfiguration.Current.MaximumNumberofFoodItemsAllowedPerCheck
    End Sub
#End Region


#Region "   Public Methods  "
    ''' <summary>
    ''' Prints the given food instruments and vouchers for one family. The printer name, password
    ''' and trays come from Clinic.Current when it is set, else from the clinic argument, while
    ''' InstrumentHelper receives the clinic argument itself. A Nothing family prints with an empty
    ''' participant number and an id of 0.
    ''' </summary>
    Sub PrintFoodInstrumentsAndCashValueVouchers(
        ByVal foodInstruments As List(Of FoodInstrument),
        ByVal family As Tormevo.Model.Family,
        ByVal clinic As Tormevo.Model.Clinic)

        ' If returns Clinic.Current unless it is Nothing, so the argument is used only as a
        ' fallback.
        Dim clinicToUse As Tormevo.Model.Clinic = If(Tormevo.Model.Clinic.Current, clinic)

        Dim printerName As String = clinicToUse.Configuration.CheckPrinterName
        Dim printerPassword As String = clinicToUse.Configuration.PrinterPassword
        Dim selectedPrinterType As PrinterType = PrinterType.Unknown
        ' Maps each instrument type to the tray it prints from. Both branches fill all four food
        ' and voucher types, and Dictionary.Add would throw if a type were added twice.
        Dim traysByInstrumentType As Dictionary(Of InstrumentType, PrinterTray) = New Dictionary(Of InstrumentType, PrinterTray)()
        ' The else branch leaves this list empty, so only the state code 37 layout passes macro
        ' maps to GeneratePrintJob.
        Dim macroMaps As List(Of MacroMap) = New List(Of MacroMap)()
        ' Field-name lists passed to InstrumentHelper as lines1, lines2 and lines3. Only the else
        ' branch fills lines3.
        Dim lines1 As List(Of String) = New List(Of String)()
        Dim lines2 As List(Of String) = New List(Of String)()
        Dim lines3 As List(Of String) = New List(Of String)()
        Dim dateFormatToUse As String = String.Empty
        Dim participantNumber As String
        Dim participantId As Integer

        ' The configured state code selects the printer model, tray layout, macro maps, date
        ' format and field lists. Code 37 selects one layout and any other value selects the
        ' other.
        If SystemConfiguration.Current.StateFipsCode = 37 Then
            selectedPrinterType = PrinterType.TroyHPLaserJetP3015

            ' Food instruments print from the check tray and vouchers from the cash value benefits
            ' tray. Manual types share the tray of their non-manual kind.
            traysByInstrumentType.Add(InstrumentType.FoodInstrument,
                           PrintHelper.MapTrayNumberToTray(clinicToUse.Configuration.CheckPrinterTray))
            traysByInstrumentType.Add(InstrumentType.CashValueVoucher, PrintHelper.MapTrayNumberToTray(clinicToUse.Configuration.CashValueBenefitsPrinterTray))
            traysByInstrumentType.Add(InstrumentType.ManualFoodInstrument,
                           PrintHelper.MapTrayNumberToTray(clinicToUse.Configuration.CheckPrinterTray))
            traysByInstrumentType.Add(InstrumentType.ManualCashValueVoucher, PrintHelper.MapTrayNumberToTray(clinicToUse.Configuration.CashValueBenefitsPrinterTray))

            'food instrument macromaps
            macroMaps.Add(New MacroMap() With {.InstrumentType = InstrumentType.FoodInstrument, .Tray = PrintHelper.MapTrayNumberToTray(clinicToUse.Configuration.CheckPrinterTray), .NumberOfInstruments = 1, .MacroId = "11021"})
            ' Each map ties an instrument type, a tray and a count of one to three instruments to
            ' a macro id. The manual types below reuse the same ids and trays as their non-manual
            ' counterparts.
            macroMaps.Add(New MacroMap() With {.InstrumentType = InstrumentType.FoodInstrument, .Tray = PrintHelper.MapTrayNumberToTray(clinicToUse.Configuration.CheckPrinterTray), .NumberOfInstruments = 2, .MacroId = "11022"})
            macroMaps.Add(New MacroMap() With {.InstrumentType = InstrumentType.FoodInstrument, .Tray = PrintHelper.MapTrayNumberToTray(clinicToUse.Configuration.CheckPrinterTray), .NumberOfInstruments = 3, .MacroId = "11023"})
            'cvv macromaps
            macroMaps.Add(New MacroMap() With {.InstrumentType = InstrumentType.CashValueVoucher, .Tray = PrintHelper.MapTrayNumberToTray(clinicToUse.Configuration.CashValueBenefitsPrinterTray), .NumberOfInstruments = 1, .MacroId = "11101"})
            macroMaps.Add(New MacroMap() With {.InstrumentType = InstrumentType.CashValueVoucher, .Tray = PrintHelper.MapTrayNumberToTray(clinicToUse.Configuration.CashValueBenefitsPrinterTray), .NumberOfInstruments = 2, .MacroId = "11102"})
            macroMaps.Add(New MacroMap() With {.InstrumentType = InstrumentType.CashValueVoucher, .Tray = PrintHelper.MapTrayNumberToTray(clinicToUse.Configuration.CashValueBenefitsPrinterTray), .NumberOfInstruments = 3, .MacroId = "11103"})
            'manual food instrument macromaps
            macroMaps.Add(New MacroMap() With {.InstrumentType = InstrumentType.ManualFoodInstrument, .Tray = PrintHelper.MapTrayNumberToTray(clinicToUse.Configuration.CheckPrinterTray), .NumberOfInstruments = 1, .MacroId = "11021"})
            macroMaps.Add(New MacroMap() With {.InstrumentType = InstrumentType.ManualFoodInstrument, .Tray = PrintHelper.MapTrayNumberToTray(clinicToUse.Configuration.CheckPrinterTray), .NumberOfInstruments = 2, .MacroId = "11022"})
            macroMaps.Add(New MacroMap() With {.InstrumentType = InstrumentType.ManualFoodInstrument, .Tray = PrintHelper.MapTrayNumberToTray(clinicToUse.Configuration.CheckPrinterTray), .NumberOfInstruments = 3, .MacroId = "11023"})
            'manual cvv macromaps
            macroMaps.Add(New MacroMap() With {.InstrumentType = InstrumentType.ManualCashValueVoucher, .Tray = PrintHelper.MapTrayNumberToTray(clinicToUse.Configuration.CashValueBenefitsPrinterTray), .NumberOfInstruments = 1, .MacroId = "11101"})
            macroMaps.Add(New MacroMap() With {.InstrumentType = InstrumentType.ManualCashValueVoucher, .Tray = PrintHelper.MapTrayNumberToTray(clinicToUse.Configuration.CashValueBenefitsPrinterTray), .NumberOfInstruments = 2, .MacroId = "11102"})
            macroMaps.Add(New MacroMap() With {.InstrumentType = InstrumentType.ManualCashValueVoucher, .Tray = PrintHelper.MapTrayNumberToTray(clinicToUse.Configuration.CashValueBenefitsPrinterTray), .NumberOfInstruments = 3, .MacroId = "11103"})

            ' Numeric month and day without zero padding, with a four-digit year.
            dateFormatToUse = "M/d/yyyy"
            lines1.Add("ParticipantNumberLabel")
            lines1.Add("FirstUseDate2")
            lines1.Add("OutreachMessage")
            lines2.Add("ParticipantNumberLabel")
            lines2.Add("FirstUseDate2")
            lines2.Add("OutreachMessage")
        Else

            ' In this layout every instrument type prints from the single check tray, and no macro
            ' maps are added.
            selectedPrinterType = PrinterType.SourceTechnologiesST9530
            traysByInstrumentType.Add(InstrumentType.FoodInstrument,
                                   PrintHelper.MapTrayNumberToTray(clinicToUse.Configuration.CheckPrinterTray))
            traysByInstrumentType.Add(InstrumentType.CashValueVoucher, PrintHelper.MapTrayNumberToTray(clinicToUse.Configuration.CheckPrinterTray))
            traysByInstrumentType.Add(InstrumentType.ManualFoodInstrument,
                           PrintHelper.MapTrayNumberToTray(clinicToUse.Configuration.CheckPrinterTray))
            traysByInstrumentType.Add(InstrumentType.ManualCashValueVoucher, PrintHelper.MapTrayNumberToTray(clinicToUse.Configuration.CheckPrinterTray))
            ' Abbreviated month name, day and four-digit year. The month name follows the current
            ' culture.
            dateFormatToUse = "MMM d, yyyy"
            lines1.Add("ClinicId")
            lines1.Add("ClinicName")
            lines1.Add("AgencyId")
            lines1.Add("AgencyName")
            lines1.Add("ProgramSite")
            lines2.Add("ClinicId")
            lines2.Add("ClinicName")
            lines2.Add("AgencyId")
            lines2.Add("AgencyName")
            lines2.Add("ProgramSite")
            ' lines3 repeats the clinic and agency fields of lines1 and lines2 and adds
            ' participant, use-date, serial and outreach fields.
            lines3.Add("ClinicId")
            lines3.Add("ClinicName")
            lines3.Add("AgencyId")
            lines3.Add("AgencyName")
            lines3.Add("ProgramSite")
            lines3.Add("ParentGuardianName1")
            lines3.Add("ParticipantNumberLabel")
            lines3.Add("ParticipantNumber")
            lines3.Add("FirstUseDate1")
            lines3.Add("LastUseDate1")
            lines3.Add("FirstUseDate2")
            lines3.Add("SerialNumber2")
            lines3.Add("OutreachMessage")
        End If

        ' These are the values used when family is Nothing. Assigning Nothing to an Integer gives
        ' 0, so participantId is 0 in that case.
        participantNumber = String.Empty
        participantId = Nothing
        If (Not family Is Nothing) Then
            participantNumber = family.WicId
            participantId = family.ID

        End If

        ' Builds the instruments from the food instruments, the participant values and the chosen
        ' branch's field lists. The clinic passed here is the argument, not clinicToUse.
        Dim instruments As List(Of Instrument) =
         InstrumentHelper.CreateInstrumentsForFoodInstrumentsAndCashValueVouchers(
                foodInstruments,
                participantNumber,
                participantId,
                clinic,
                lines1,
                lines2,
                lines3,
                dateFormatToUse)

        ' Lays the instruments out into pages using the tray and macro maps. The printer type and
        ' password are set on the job only after it is built.
        Dim printJob As Job = PrintHelper.GeneratePrintJob(instruments,
                                        traysByInstrumentType,
                                        macroMaps
                                    )
        printJob.PrinterType = selectedPrinterType
        printJob.PrinterPassword = printerPassword

        ' Flattens each page's printed instruments into one list, in page order and then
        ' instrument order within a page.
        Dim printedInstruments As List(Of PrintedInstrument) = (printJob.PrintedPages.SelectMany(Function(page) page.PrintedInstruments)).ToList()

        ' PCL is generated for each printed instrument, with both trailing arguments set to 0,
        ' before the job's PclData is read and sent.
        For Each currentInstrument As PrintedInstrument In printedInstruments
            PrintHelper.GeneratePcl(currentInstrument,
                                    printJob.PrinterType,
                                    0,
                                    0
                                    )
        Next
        ' Sends the job's PCL bytes raw to the named printer under this job title.
        RawPrinterHelper.SendBytesToPrinter(printerName, printJob.PclData, "Food Instruments And Cash Value Vouchers")
    End Sub

    ''' <summary>
    ''' Clears ManualTemplateID on each given instrument, which changes the caller's objects. It
    ''' then wraps the participant in a new Family before calling the food-instrument method.
    ''' </summary>
    Sub PrintMockParticipantFoodInstrumentsAndCashValueVouchers(
        ByVal foodInstruments As List(Of FoodInstrument),
        ByVal participant As Tormevo.Model.MockParticipant,
        ByVal clinic As Tormevo.Model.Clinic)


        For Each currentInstrument As FoodInstrument In foodInstruments
            currentInstrument.ManualTemplateID = Nothing
        Next

        ' Stays Nothing when participant is Nothing, which the called method turns into an empty
        ' participant number and an id of 0.
        Dim participantFamily As Tormevo.Model.Family = Nothing

        If (Not participant Is Nothing) Then
            participantFamily = New Tormevo.Model.Family()
            ' Only WicId and ID are set, and these are the two Family values the called method
            ' reads.
            participantFamily.WicId = participant.FamilyIdentifier
            participantFamily.ID = participant.ID

        End If

        PrintFoodInstrumentsAndCashValueVouchers(foodInstruments, participantFamily, clinic)
    End Sub

    ''' <summary>
    ''' Prints one force-pay food instrument. Unlike the food-instrument path, settings always come
    ''' from Clinic.Current, the printer type is fixed, every tray is the check tray and no macro
    ''' maps are passed.
    ''' </summary>
    Sub PrintForcePayFoodInstruments(ByVal FoodInstrument As FoodInstrument, ByVal PayExactly As Decimal, ByVal PaymentforFoodInstrumentNumbers As String, ByVal Notes As String)

        Dim printerName As String = Tormevo.Model.Clinic.Current.Configuration.CheckPrinterName
        Dim printerPassword As String = Tormevo.Model.Clinic.Current.Configuration.PrinterPassword
        Dim selectedPrinterType As PrinterType = PrinterType.SourceTechnologiesST9530
        Dim traysByInstrumentType As Dictionary(Of InstrumentType, PrinterTray) = New Dictionary(Of InstrumentType, PrinterTray)()
        Dim macroMaps As List(Of MacroMap) = New List(Of MacroMap)()

        ' ForcePay is mapped along with the four food and voucher types, all to the same check
        ' tray.
        traysByInstrumentType.Add(InstrumentType.ForcePay,
                               PrintHelper.MapTrayNumberToTray(Tormevo.Model.Clinic.Current.Configuration.CheckPrinterTray))
        traysByInstrumentType.Add(InstrumentType.FoodInstrument,
                               PrintHelper.MapTrayNumberToTray(Tormevo.Model.Clinic.Current.Configuration.CheckPrinterTray))
        traysByInstrumentType.Add(InstrumentType.CashValueVoucher, PrintHelper.MapTrayNumberToTray(Tormevo.Model.Clinic.Current.Configuration.CheckPrinterTray))
        traysByInstrumentType.Add(InstrumentType.ManualFoodInstrument,
                               PrintHelper.MapTrayNumberToTray(Tormevo.Model.Clinic.Current.Configuration.CheckPrinterTray))
        traysByInstrumentType.Add(InstrumentType.ManualCashValueVoucher, PrintHelper.MapTrayNumberToTray(Tormevo.Model.Clinic.Current.Configuration.CheckPrinterTray))

        ' Field-name list passed as the force-pay second lines. Its contents depend on whether
        ' Notes is blank or whitespace only.
        Dim forcePayLines2 As List(Of String) = New List(Of String)()
        Dim dateFormatToUse = "MMM d, yyyy"

        If String.IsNullOrWhiteSpace(Notes) Then
            forcePayLines2.Add("Notes")
        Else
            forcePayLines2.Add("PaymentForFILabel")
            forcePayLines2.Add("PaymentForFI")
        End If

        ' When the instrument has no VendorID, the vendor strings stay empty and the address stays
        ' Nothing.
        Dim vendorName As String = String.Empty
        Dim vendorId As String = String.Empty
        Dim vendorAddress As Tormevo.Model.Address = Nothing
        If (Not FoodInstrument.VendorID Is Nothing) Then
            ' Three lookups use the same vendor id: the name comes from the vendor, VendorWICId
            ' from GetVendorWIC, and the address from GetVendorPhysicalAddress.
            Dim selectedVendor As Model.Vendor = Model.Vendor.GetVendor(FoodInstrument.VendorID.Value)
            vendorName = selectedVendor.Name
            vendorId = Model.Vendor.GetVendorWIC(FoodInstrument.VendorID.Value, Nothing, Nothing).VendorWICId
            vendorAddress = selectedVendor.GetVendorPhysicalAddress(FoodInstrument.VendorID.Value)
        End If

        ' Builds the force-pay instruments from the instrument, the vendor values, the exact
        ' payment, the paid instrument numbers, the notes and the field list.
        Dim instruments As List(Of Instrument) =
         InstrumentHelper.CreateInstrumentsForForcePayFoodInstruments(FoodInstrument,
                                                                      vendorId,
                                                                      vendorName,
                                                                      vendorAddress,
                                                                      PayExactly,
                                                                      PaymentforFoodInstrumentNumbers,
                                                                      Notes,
                                                                      forcePayLines2,
                                                                      dateFormatToUse)

        ' From here the steps mirror the food-instrument path: lay out, set the printer type and
        ' password, generate PCL per printed instrument, then send the bytes under a force-pay
        ' title.
        Dim printJob As Job = PrintHelper.GeneratePrintJob(instruments,
                                        traysByInstrumentType,
                                        macroMaps
                                    )
        printJob.PrinterType = selectedPrinterType
        printJob.PrinterPassword = printerPassword

        Dim printedInstruments As List(Of PrintedInstrument) = (printJob.PrintedPages.SelectMany(Function(page) page.PrintedInstruments)).ToList()

        For Each currentInstrument As PrintedInstrument In printedInstruments
            PrintHelper.GeneratePcl(currentInstrument,
                                    printJob.PrinterType,
                                    0,
                                    0
                                    )
        Next
        RawPrinterHelper.SendBytesToPrinter(printerName, printJob.PclData, "Force Pay Food Instruments")

    End Sub

    ''' <summary>
    ''' Builds one check per farmers market instrument in list order and pads the list with voided
    ''' checks to a multiple of three. It then sends the rendered document as a string to the
    ''' clinic's check printer with MICR printing on. The account and routing numbers come from the
    ''' system configuration and are the same on every check.
    ''' </summary>
    Sub PrepareFarmersMarketFoodInstrumentsandPrint(
        ByVal farmersmarketFoodInstrumentsList As List(Of Tormevo.Model.FarmersMarketFoodInstrument),
        ByVal loggedinClinic As Tormevo.Model.Clinic)

        m_Checks = New ArrayList

        Dim check As CheckDocument.Check
        Dim accountNumber As String = Tormevo.Model.SystemConfiguration.Current.FMCheckAccountNumber
        Dim routingNumber As String = Tormevo.Model.SystemConfiguration.Current.FMCheckRoutingNumber
        Dim printerName As String
        Dim farmersMarketDocument As New CheckDocument(FoodInstrumentType.FarmersMarketFoodInstrument)


        Dim totalFINeeded As Integer = farmersmarketFoodInstrumentsList.Count
        Dim modCheckCount As Integer

        Dim fm As Tormevo.Model.FarmersMarketFoodInstrument

        ' Counts the voided checks needed to reach a multiple of three. For 7 instruments, 7 Mod 3
        ' = 1, so 3 - 1 = 2 blanks give 9 checks. For 6 or 0 instruments the result is 3, which
        ' the later test treats as no padding.
        modCheckCount = 3 - (farmersmarketFoodInstrumentsList.Count Mod 3)

        For i As Integer = 0 To totalFINeeded - 1 Step 1
            fm = farmersmarketFoodInstrumentsList.Item(i)
            check = New CheckDocument.Check
            check.ItemsOnCheck = New ArrayList
            ' A Nothing name leaves ParentGuardian1Name unset, and longer names are cut to their
            ' first 21 characters.
            Dim parentGuardian1Name As String = fm.PrintName

            If Not parentGuardian1Name Is Nothing Then
                If (parentGuardian1Name.Length > 21) Then
                    check.ParentGuardian1Name = parentGuardian1Name.Substring(0, 21)
                Else
                    check.ParentGuardian1Name = parentGuardian1Name
                End If
            End If

            ' fm.Family must be set. FirstUseDate, ExpirationDate, LastUseDate and
            ' ObligationAmount are read through .Value, which throws InvalidOperationException on
            ' an empty Nullable.
            check.ParticipantId = fm.Family.WicId
            ' The "d" format gives the current culture's short date pattern. The printed date
            ' comes from TormevoDate, not from the instrument.
            check.IssuedDate = fm.FirstUseDate.Value.ToString("d")
            check.PrintedDate = TormevoDate.ToString("d")
            check.LastDepositDate = fm.ExpirationDate.Value.ToString("d")
            ' Formats the amount as currency in the current culture, then upper-cases it.
            check.ObligationAmount = String.Format("{0:C}", fm.ObligationAmount.Value).ToUpper()
            check.FDTU = fm.FirstUseDate.Value.ToString("d")
            check.LDTU = fm.LastUseDate.Value.ToString("d")
            ' The clinic and agency ids carry label text and end with " - ", ahead of the separate
            ' name fields.
            check.ClinicId = "Clinic: " & loggedinClinic.ID.ToString & " - "
            check.ClinicName = loggedinClinic.ClinicName
            check.AgencyId = "Agency: " & loggedinClinic.LocalAgencyID.ToString & " - "
            check.AgencyName = loggedinClinic.LocalAgency.LocalAgencyName
            check.RountingNumber = routingNumber
            check.AccountNumber = accountNumber
            ' Joins the agency's padded alternate id and the clinic's truncated alternate id with
            ' a slash.
            check.ProgramSite = loggedinClinic.LocalAgency.GetAlternateIDByPadLeftZero & "/" & loggedinClinic.GetClinicAlternateIDByTruncatingLocalAgencyAlternateID()
            check.SerialNumber = fm.SerialNumber.ToString
            ' Gives the amount in words; for example, 12.50 becomes TWELVE DOLLARS AND 50 CENTS
            ' after upper-casing.
            check.ObligationAmountInWords = DollarAmounttoWordsLessthan20(fm.ObligationAmount.Value).ToUpper

            m_Checks.Add(check)
        Next

        ' A value of 3 means the count is already a multiple of three, so no voided checks are
        ' added.
        If modCheckCount < 3 Then

            For i As Integer = 1 To modCheckCount Step 1
                check = New CheckDocument.Check
                check.ItemsOnCheck = New ArrayList
                ' Voided padding checks carry only an empty item list and the void flag.
                check.IsVoided = True
                m_Checks.Add(check)
            Next
        End If


        ' The printer name, password and tray come from Clinic.Current, not loggedinClinic. The
        ' tray is the farmers market tray, not the check tray.
        printerName = Tormevo.Model.Clinic.Current.Configuration.CheckPrinterName

        farmersMarketDocument.Checks = m_Checks
        farmersMarketDocument.PrinterPassword = Tormevo.Model.Clinic.Current.Configuration.PrinterPassword
        farmersMarketDocument.TrayNumber = Tormevo.Model.Clinic.Current.Configuration.FarmersMarketPrinterTray

        farmersMarketDocument.PrintMicr = True
        ' PrintChecks renders every check in m_Checks, voided ones included, and the result is
        ' sent as a string rather than as bytes.
        RawPrinterHelper.SendStringToPrinter(printerName, farmersMarketDocument.PrintChecks())

    End Sub

    ''' <summary>
    ''' Spells the whole-dollar part in words for 1 to 20 and appends the cents. The amount is split
    ''' at ".", so 12.5 gives dollars "12" and cents "5", padded to "50", producing "Twelve dollars
    ''' and 50 cents". For 7 there is no point, so cents is "0" and the result is "Seven dollars and
    ''' no/100". Dollar parts outside 1 to 20, such as 0 or 25, fall to the digits followed by "
    ''' dollars".
    ''' </summary>
    Private Function DollarAmounttoWordsLessthan20(ByVal amount As Decimal) As String
        Dim dollarAndCentsAmts() As String = amount.ToString.Split("."c)
        Dim dollarAmt As String = dollarAndCentsAmts(0)
        Dim centsAmt As String
        If dollarAndCentsAmts.Length > 1 Then
            centsAmt = dollarAndCentsAmts(1).PadRight(2, "0"c)
        Else
            centsAmt = "0"
        End If
        Dim dollarInWords As String = String.Empty

        Select Case dollarAmt
            Case "1" : dollarInWords = "One dollar"
            Case "2" : dollarInWords = "Two dollars"
            Case "3" : dollarInWords = "Three dollars"
            Case "4" : dollarInWords = "Four dollars"
            Case "5" : dollarInWords = "Five dollars"
            Case "6" : dollarInWords = "Six dollars"
            Case "7" : dollarInWords = "Seven dollars"
            Case "8" : dollarInWords = "Eight dollars"
            Case "9" : dollarInWords = "Nine dollars"
            Case "10" : dollarInWords = "Ten dollars"
            Case "11" : dollarInWords = "Eleven dollars"
            Case "12" : dollarInWords = "Twelve dollars"
            Case "13" : dollarInWords = "Thirteen dollars"
            Case "14" : dollarInWords = "Fourteen dollars"
            Case "15" : dollarInWords = "Fifteen dollars"
            Case "16" : dollarInWords = "Sixteen dollars"
            Case "17" : dollarInWords = "Seventeen dollars"
            Case "18" : dollarInWords = "Eighteen dollars"
            Case "19" : dollarInWords = "Nineteen dollars"
            Case "20" : dollarInWords = "Twenty dollars"
            Case Else : dollarInWords = dollarAmt & " dollars"
        End Select

        ' Cents are the digits after the point, padded to two places, so a zero fractional
        ' part, or no point at all, yields the "no/100" form.
        If (Integer.Parse(centsAmt) > 0) Then
            dollarInWords = dollarInWords & " and " & centsAmt & " cents"
        Else
            dollarInWords = dollarInWords & " and no/100"
        End If

        Return dollarInWords

    End Function

#End Region

End Class
