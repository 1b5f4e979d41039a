' Lays out food-instrument checks at configured coordinates and renders them two ways: PrintChecks
' returns a PJL/PCL job string that includes MICR lines, and PrintChecksUsingFixedDocument returns
' a WPF FixedDocument of positioned TextBlocks. The constructor copies one instrument type's
' layout rows from Configuration.Current.CheckPositions into Point and label fields. Both render
' paths read those fields, move elements down by slot number times m_CheckHeight, and fill empty
' slots on the last page with void checks. Callers construct the object, assign Checks, optionally
' set TrayNumber, PrinterPassword and the MICR flags, then call a print method. The fixed-document
' path overwrites m_CheckHeight for any later call.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.IO
Imports System.Linq
Imports System.Text
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports Tormevo.Model

''' <summary>
''' Derives from PrintDocument, but both public print methods build their whole output in memory and
''' hand it back to the caller as a return value.
''' </summary>
Public Class CheckDocument
    Inherits PrintDocument
    ''' <summary>
    ''' Read by the MICR step of PrintCheckOnFixedPage; the PCL path in PrintCheck ignores it.
    ''' </summary>
    Private m_IncludeCheckDigit As Boolean
    Private m_PrintMicr As Boolean
    ''' <summary>
    ''' Written between quotes into the PJL LDECLARE line that opens every job built by PrintChecks.
    ''' </summary>
    Private m_PrinterPassword As String
    ''' <summary>
    ''' Stays 0 unless the state FIPS code is 37, and PrintChecks emits the overlay command only
    ''' when this is greater than 0.
    ''' </summary>
    Private m_OverlayId As Integer

    ''' <summary>
    ''' Vertical distance between two check slots, in the same units as the positions. PrintChecks
    ''' uses the configured value, read as 600 units per inch once the job sets that unit;
    ''' PrintChecksUsingFixedDocument replaces it with 350.
    ''' </summary>
    Private m_CheckHeight As Integer
    ''' <summary>
    ''' Slot count per sheet. It drives form feeds and last-page padding. If the configuration has
    ''' no parseable ChecksPerPage row it stays 0, and the slot counter is then never reset and no
    ''' padding runs.
    ''' </summary>
    Private m_ChecksPerPage As Integer
    ''' <summary>
    ''' Every position field is a System.Drawing.Point that keeps its default (0,0) until a matching
    ''' configuration row sets it. The render methods compare against Nothing, so a row placed
    ''' exactly at 0,0 is treated as absent and its text is skipped.
    ''' </summary>
    Private m_PosParentguardian1Name As Point
    Private m_PosPrintedDate As Point
    Private m_PosCheckItemFirstDescription As Point
    ''' <summary>
    ''' Only the Y part is used: the vertical step between item rows printed in any font other than
    ''' SmallFont16.
    ''' </summary>
    Private m_PosCheckItemOffset As Point
    ''' <summary>
    ''' Y step used instead of m_PosCheckItemOffset for rows printed in SmallFont16, which are the
    ''' item lines and the END OF LIST line.
    ''' </summary>
    Private m_PosCheckItemSmallerOffset As Point
    Private m_PosAgencyId As Point
    Private m_PosAgentcyName As Point
    Private m_PosClinicId As Point
    Private m_PosClinicName As Point
    Private m_PosRountingNumber As Point
    Private m_PosRountingNumber1 As Point
    Private m_PosAccountNumber As Point
    Private m_PosMicrSerialNumber As Point
    Private m_OnusText As String
    Private m_VoidedCheck As Check
    ''' <summary>
    ''' Boxed Check structures, indexed in order by both print methods. It must be assigned before
    ''' printing, because Count is read with no null check. Any element that is not a Check fails
    ''' the CType cast.
    ''' </summary>
    Private m_Checks As ArrayList
    Private m_PrintPreviewFont As Font
    ''' <summary>
    ''' Running list index shared by both print methods, which reset it to 0 before their loops.
    ''' </summary>
    Private m_CheckCount As Integer
    Private m_PosCheckItemFirstQty As Point
    Private m_PosCheckItemFirstUOM As Point
    Private m_PosCheckItemFreeForm As Point
    Private m_PosCheckItemVoidText As Point
    ''' <summary>
    ''' Used as the width of one MICR character when PrintCheck right-aligns the serial number
    ''' ending at m_PosMicrSerialNumber.X.
    ''' </summary>
    Private Const m_CharWidthAt600Dpi As Integer = 75
    Private m_PosHStateHeading As Point
    ''' <summary>
    ''' The m_Value* strings hold label text taken straight from the Value column of the layout row,
    ''' printed as-is next to the matching m_Pos* point.
    ''' </summary>
    Private m_ValueHStateHeading As String
    Private m_PosHStateHeading2 As Point
    Private m_ValueHStateHeading2 As String
    Private m_PosHStateHeading1 As Point
    Private m_ValueHStateHeading1 As String
    Private m_PosHStateNote As Point
    Private m_ValueHStateNote As String
    Private m_PosHStateNote1 As Point
    Private m_ValueHStateNote1 As String
    Private m_PosHParentguardian1Name As Point
    Private m_ValueHParentguardian1Name As String
    Private m_PosHIssuedDate As Point
    Private m_ValueHIssuedDate As String
    Private m_PosIssuedDate As Point
    Private m_PosHParticipantNumber As Point
    Private m_ValueHParticipantNumber As String
    Private m_PosParticipantNumber As Point
    Private m_PosHFirstDateToUse As Point
    Private m_ValueHFirstDateToUse As String
    Private m_PosFirstDateToUse As Point
    Private m_PosHFirstDateToUse1 As Point
    Private m_ValueHFirstDateToUse1 As String
    Private m_PosFirstDateToUse1 As Point
    Private m_PosFirstDateToUse2 As Point
    Private m_PosHLastUseDate As Point
    Private m_ValueHLastUseDate As String
    Private m_PosHLastUseDate1 As Point
    Private m_ValueHLastUseDate1 As String
    Private m_PosLastUseDate As Point
    Private m_PosLastUseDate1 As Point
    Private m_PosHLastDepositDate As Point
    Private m_ValueHLastDepositDate As String
    Private m_PosLastDepositDate As Point
    Private m_PosHObligationAmount As Point
    Private m_ValueHObligationAmount As String
    Private m_PosObligationAmount As Point
    Private m_PosObligationAmountInWords As Point
    Private m_PosSerialNumber As Point
    Private m_PosHSerialNumber As Point
    Private m_ValueHSerialNumber As String
    Private m_PosHProgramSite As Point
    Private m_ValueHProgramSite As String
    Private m_PosProgramSite As Point
    Private m_PosHDateTransacted As Point
    Private m_ValueHDateTransacted As String
    Private m_PosHStampNote As Point
    Private m_ValueHStampNote As String
    Private m_PosHStampNote1 As Point
    Private m_ValueHStampNote1 As String
    Private m_PosHPayExactly As Point
    Private m_ValueHPayExactly As String
    Private m_PosHPayExactlyDollarSign As Point
    Private m_ValueHPayExactlyDollarSign As String
    Private m_PosPayExactAmount As Point
    Private m_PosHCorrectedAmount As Point
    Private m_ValueHCorrectedAmount As String
    Private m_PosHRedeemableNote1 As Point
    Private m_ValueHRedeemableNote1 As String
    Private m_PosHRedeemableNote2 As Point
    Private m_ValueHRedeemableNote2 As String
    Private m_PosHVoidIfnotDepositedNote1 As Point
    Private m_ValueHVoidIfnotDepositedNote1 As String
    Private m_PosHVoidIfnotDepositedNote2 As Point
    Private m_ValueHVoidIfnotDepositedNote2 As String
    Private m_PosHVoidIfnotDepositedNote3 As Point
    Private m_ValueHVoidIfnotDepositedNote3 As String
    Private m_PosHSignatureCross As Point
    Private m_ValueHSignatureCross As String
    Private m_PosHSignatureNote As Point
    Private m_ValueHSignatureNote As String
    Private m_PosHSignatureNote1 As Point
    Private m_ValueHSignatureNote1 As String

    ''' <summary>
    ''' CVV label texts and positions; they print only when the configuration for the current
    ''' instrument type defines them.
    ''' </summary>
    Private m_PosCVVCheckItem1 As Point
    Private m_ValueCVVCheckItem1 As String
    Private m_PosCVVCheckItem2 As Point
    Private m_ValueCVVCheckItem2 As String
    Private m_posCVVCashValue As Point
    Private m_posNotToExceedValue As Point

    Private m_PosCheckItemNote1 As Point
    Private m_ValueCheckItemNote1 As String
    Private m_PosCheckItemNote2 As Point
    Private m_ValueCheckItemNote2 As String
    Private m_PosCheckItemNote3 As Point
    Private m_ValueCheckItemNote3 As String
    Private m_PosNOCashBackNote As Point
    Private m_ValueNOCashBackNote As String
    ''' <summary>
    ''' Overwritten by the constructor. The render methods switch on it to choose the font for the
    ''' two state-note lines.
    ''' </summary>
    Private m_FoodInstrumenttype As FoodInstrumentType = FoodInstrumentType.WICFoodInstrument

    ''' <summary>
    ''' Nothing until TrayNumber is set, in which case PrintChecks emits no tray-selection fragment.
    ''' </summary>
    Private m_TrayNumber As Nullable(Of Integer)

    Private m_PosHPayToVendorInfo As Point
    Private m_ValueHPayToVendorInfo As String
    Private m_PosPayToVendorName As Point
    Private m_PosPayToVendorAddress1 As Point
    Private m_PosPayToVendorAddress2 As Point
    Private m_PosHPaymentForFI As Point
    Private m_ValueHPaymentForFI As String
    Private m_PosPaymentForFI As Point
    Private m_PosHVendorNumber As Point
    Private m_ValueHVendorNumber As String
    Private m_PosVendorNumber As Point

    ''' <summary>
    ''' FontFamily objects used by GetPrintCheckTextControl; the PCL path selects fonts with escape
    ''' sequences instead.
    ''' </summary>
    Private m_courierFont As System.Windows.Media.FontFamily
    Private m_micrFont As System.Windows.Media.FontFamily

    ''' <summary>
    ''' Passed to PclCommands.PrintMicrText for each MICR segment. The constructor chooses it from
    ''' the state FIPS code.
    ''' </summary>
    Private m_printerType As PrinterType = PrinterType.Unknown


    ''' <summary>
    ''' Write-only, so the password cannot be read back from this object. Leaving it unset writes an
    ''' empty value between the quotes.
    ''' </summary>
    Public WriteOnly Property PrinterPassword As String
        Set(value As String)
            m_PrinterPassword = value
        End Set
    End Property

    ''' <summary>
    ''' Reset to False by the constructor; it affects the fixed-document MICR account line.
    ''' </summary>
    Public Property IncludeCheckDigit As Boolean
        Get
            Return m_IncludeCheckDigit
        End Get
        Set(value As Boolean)
            m_IncludeCheckDigit = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True in the constructor. When False, both render paths skip the routing, account
    ''' and serial MICR text.
    ''' </summary>
    Public Property PrintMicr As Boolean
        Get
            Return m_PrintMicr
        End Get
        Set(value As Boolean)
            m_PrintMicr = value
        End Set
    End Property

    ''' <summary>
    ''' Replaces the list reference; the list is not copied, so changes the caller makes before
    ''' printing are picked up.
    ''' </summary>
    Public WriteOnly Property Checks As ArrayList
        Set(value As ArrayList)
            m_Checks = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as a nullable. PrintChecks maps it to a tray fragment differently for FIPS code 37
    ''' and for other states.
    ''' </summary>
    Public WriteOnly Property TrayNumber As Integer
        Set(value As Integer)
            m_TrayNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Member names are matched via ToString against the Type column of the configuration rows, so
    ''' renaming a member breaks its layout lookup.
    ''' </summary>
    Private Enum CheckPositionType
        WICFI
        FMFI
        CVVFI
        FORCEPAY
        FORCEPAYMANUAL
    End Enum


    ''' <summary>
    ''' Loads the layout for one instrument type and fixes the fonts, printer type and defaults. An
    ''' FIType outside the five handled cases leaves cPosition empty, so every position stays (0,0),
    ''' and m_CheckHeight and m_ChecksPerPage stay 0.
    ''' </summary>
    Public Sub New(FIType As FoodInstrumentType)

        m_FoodInstrumenttype = FIType
        ' Starts empty so the For Each below is harmless when no Case matches.
        Dim cPosition As New List(Of Model.Lookup.CheckPosition)

        Select Case FIType
            Case FoodInstrumentType.WICFoodInstrument
                ' Filters the shared configuration to rows whose Type text equals the enum name,
                ' for example "WICFI".
                cPosition = (From _CP In Configuration.Current.CheckPositions
                             Where _CP.Type = CheckPositionType.WICFI.ToString
                             Select _CP).ToList

                ' Overlay ids are chosen per instrument type only for state FIPS code 37; other
                ' states keep m_OverlayId at 0 and print with no overlay.
                If SystemConfiguration.Current.StateFipsCode = 37 Then
                    m_OverlayId = 11023
                End If

            Case FoodInstrumentType.FarmersMarketFoodInstrument
                cPosition = (From _CP In Configuration.Current.CheckPositions
                             Where _CP.Type = CheckPositionType.FMFI.ToString
                             Select _CP).ToList
                If SystemConfiguration.Current.StateFipsCode = 37 Then
                    m_OverlayId = 11013
                End If

            Case FoodInstrumentType.CashValueVoucher
                cPosition = (From _CP In Configuration.Current.CheckPositions
                             Where _CP.Type = CheckPositionType.CVVFI.ToString
                             Select _CP).ToList
                If SystemConfiguration.Current.StateFipsCode = 37 Then
                    m_OverlayId = 11103
                End If

            Case FoodInstrumentType.ForcePay
                cPosition = (From _CP In Configuration.Current.CheckPositions
                            Where _CP.Type = CheckPositionType.FORCEPAY.ToString
                            Select _CP).ToList
                If SystemConfiguration.Current.StateFipsCode = 37 Then
                    m_OverlayId = 11023
                End If

            Case FoodInstrumentType.ForcePayManualEntry
                cPosition = (From _CP In Configuration.Current.CheckPositions
                             Where _CP.Type = CheckPositionType.FORCEPAYMANUAL.ToString
                             Select _CP).ToList
                If SystemConfiguration.Current.StateFipsCode = 37 Then
                    m_OverlayId = 11023
                End If

        End Select

        ' Each row's Description chooses the field it fills. Unknown descriptions are ignored, and
        ' when a description appears twice the later row overwrites the earlier one.
        For Each CP In cPosition

            Select Case CP.Description

                Case "CheckHeight"
                    ' TryParse writes 0 into the field when the text is not an integer, so a bad
                    ' CheckHeight stacks every slot at the same offset.
                    Integer.TryParse(CP.Value, m_CheckHeight)

                Case "ChecksPerPage"
                    Integer.TryParse(CP.Value, m_ChecksPerPage)

                ' Cases named with a leading H keep both the row's Value as label text and its
                ' coordinates; the rest keep only coordinates and take their text from each Check.
                Case "HStateHeading"
                    m_ValueHStateHeading = CP.Value
                    SetPointValue(m_PosHStateHeading, CP)
                Case "HStateHeading2"
                    m_ValueHStateHeading2 = CP.Value
                    SetPointValue(m_PosHStateHeading2, CP)
                Case "HStateHeading1"
                    m_ValueHStateHeading1 = CP.Value
                    SetPointValue(m_PosHStateHeading1, CP)

                Case "HStateNote"
                    m_ValueHStateNote = CP.Value
                    SetPointValue(m_PosHStateNote, CP)
                Case "HStateNote1"
                    m_ValueHStateNote1 = CP.Value
                    SetPointValue(m_PosHStateNote1, CP)

                Case "HCorrectedAmount"
                    m_ValueHCorrectedAmount = CP.Value
                    SetPointValue(m_PosHCorrectedAmount, CP)

                Case "HParentguardian1Name"
                    m_ValueHParentguardian1Name = CP.Value
                    SetPointValue(m_PosHParentguardian1Name, CP)
                ' The value printed here comes from Check.ParentGuardian1Name, so only the
                ' position is taken from the row.
                Case "Parentguardian1Name"
                    SetPointValue(m_PosParentguardian1Name, CP)

                Case "HIssuedDate"
                    m_ValueHIssuedDate = CP.Value
                    SetPointValue(m_PosHIssuedDate, CP)
                Case "IssuedDate"
                    SetPointValue(m_PosIssuedDate, CP)

                Case "HProgramSite"
                    m_ValueHProgramSite = CP.Value
                    SetPointValue(m_PosHProgramSite, CP)
                Case "ProgramSite"
                    SetPointValue(m_PosProgramSite, CP)

                Case "HLastDepositDate"
                    m_ValueHLastDepositDate = CP.Value
                    SetPointValue(m_PosHLastDepositDate, CP)
                Case "LastDepositDate"
                    SetPointValue(m_PosLastDepositDate, CP)

                Case "HObligationAmount"
                    m_ValueHObligationAmount = CP.Value
                    SetPointValue(m_PosHObligationAmount, CP)
                Case "ObligationAmount"
                    SetPointValue(m_PosObligationAmount, CP)
                Case "ObligationAmountInWords"
                    SetPointValue(m_PosObligationAmountInWords, CP)

                Case "ClinicId"
                    SetPointValue(m_PosClinicId, CP)
                Case "ClinicName"
                    SetPointValue(m_PosClinicName, CP)

                Case "HParticipantNumber"
                    m_ValueHParticipantNumber = CP.Value
                    SetPointValue(m_PosHParticipantNumber, CP)
                Case "ParticipantNumber"
                    SetPointValue(m_PosParticipantNumber, CP)

                Case "AgencyId"
                    SetPointValue(m_PosAgencyId, CP)
                Case "AgencyName"
                    SetPointValue(m_PosAgentcyName, CP)

                Case "HFirstDateToUse"
                    m_ValueHFirstDateToUse = CP.Value
                    SetPointValue(m_PosHFirstDateToUse, CP)
                Case "HFirstDateToUse1"
                    m_ValueHFirstDateToUse1 = CP.Value
                    SetPointValue(m_PosHFirstDateToUse1, CP)
                Case "FirstDateToUse"
                    SetPointValue(m_PosFirstDateToUse, CP)
                Case "FirstDateToUse1"
                    SetPointValue(m_PosFirstDateToUse1, CP)
                Case "FirstDateToUse2"
                    SetPointValue(m_PosFirstDateToUse2, CP)

                Case "HLastUseDate"
                    m_ValueHLastUseDate = CP.Value
                    SetPointValue(m_PosHLastUseDate, CP)
                Case "HLastUseDate1"
                    m_ValueHLastUseDate1 = CP.Value
                    SetPointValue(m_PosHLastUseDate1, CP)

                Case "LastUseDate"
                    SetPointValue(m_PosLastUseDate, CP)

                Case "LastUseDate1"
                    SetPointValue(m_PosLastUseDate1, CP)

                Case "PrintedDate"
                    SetPointValue(m_PosPrintedDate, CP)

                ' The spelling "RountingNumber" must match the Description text in the
                ' configuration rows exactly.
                Case "RountingNumber"
                    SetPointValue(m_PosRountingNumber, CP)
                Case "RountingNumber1"
                    SetPointValue(m_PosRountingNumber1, CP)
                Case "AccountNumber"
                    SetPointValue(m_PosAccountNumber, CP)
                Case "MicrSerialNumber"
                    SetPointValue(m_PosMicrSerialNumber, CP)

                Case "HSerialNumber"
                    m_ValueHSerialNumber = CP.Value
                    SetPointValue(m_PosHSerialNumber, CP)
                Case "SerialNumber"
                    SetPointValue(m_PosSerialNumber, CP)
                Case "HDateTransacted"
                    m_ValueHDateTransacted = CP.Value
                    SetPointValue(m_PosHDateTransacted, CP)
                Case "HStampNote"
                    m_ValueHStampNote = CP.Value
                    SetPointValue(m_PosHStampNote, CP)
                Case "HStampNote1"
                    m_ValueHStampNote1 = CP.Value
                    SetPointValue(m_PosHStampNote1, CP)
                Case "HPayExactly"
                    m_ValueHPayExactly = CP.Value
                    SetPointValue(m_PosHPayExactly, CP)
                Case "HPayExactlyDollarSign"
                    m_ValueHPayExactlyDollarSign = CP.Value
                    SetPointValue(m_PosHPayExactlyDollarSign, CP)
                Case "PayExactAmount"
                    SetPointValue(m_PosPayExactAmount, CP)

                Case "HRedeemableNote1"
                    m_ValueHRedeemableNote1 = CP.Value
                    SetPointValue(m_PosHRedeemableNote1, CP)
                Case "HRedeemableNote2"
                    m_ValueHRedeemableNote2 = CP.Value
                    SetPointValue(m_PosHRedeemableNote2, CP)

                Case "HVoidIfnotDepositedNote1"
                    m_ValueHVoidIfnotDepositedNote1 = CP.Value
                    SetPointValue(m_PosHVoidIfnotDepositedNote1, CP)
                Case "HVoidIfnotDepositedNote2"
                    m_ValueHVoidIfnotDepositedNote2 = CP.Value
                    SetPointValue(m_PosHVoidIfnotDepositedNote2, CP)
                Case "HVoidIfnotDepositedNote3"
                    m_ValueHVoidIfnotDepositedNote3 = CP.Value
                    SetPointValue(m_PosHVoidIfnotDepositedNote3, CP)

                Case "HSignatureCross"
                    m_ValueHSignatureCross = CP.Value
                    SetPointValue(m_PosHSignatureCross, CP)
                Case "HSignatureNote"
                    m_ValueHSignatureNote = CP.Value
                    SetPointValue(m_PosHSignatureNote, CP)
                Case "HSignatureNote1"
                    m_ValueHSignatureNote1 = CP.Value
                    SetPointValue(m_PosHSignatureNote1, CP)
                Case "HPayToVendorInfo"
                    m_ValueHPayToVendorInfo = CP.Value
                    SetPointValue(m_PosHPayToVendorInfo, CP)
                Case "HPaymentForFI"
                    m_ValueHPaymentForFI = CP.Value
                    SetPointValue(m_PosHPaymentForFI, CP)

                Case "HVendorNumber"
                    m_ValueHVendorNumber = CP.Value
                    SetPointValue(m_PosHVendorNumber, CP)

                Case "VendorNumber"
                    SetPointValue(m_PosVendorNumber, CP)
                Case "PayToVendorName"
                    SetPointValue(m_PosPayToVendorName, CP)
                Case "PayToVendorAddress1"
                    SetPointValue(m_PosPayToVendorAddress1, CP)
                Case "PayToVendorAddress2"
                    SetPointValue(m_PosPayToVendorAddress2, CP)
                Case "PaymentForFI"
                    SetPointValue(m_PosPaymentForFI, CP)
                Case "CVVCheckItem1"
                    m_ValueCVVCheckItem1 = CP.Value
                    SetPointValue(m_PosCVVCheckItem1, CP)
                Case "CVVCheckItem2"
                    m_ValueCVVCheckItem2 = CP.Value
                    SetPointValue(m_PosCVVCheckItem2, CP)
                Case "CVVCashValue"
                    SetPointValue(m_posCVVCashValue, CP)
                Case "NotToExceedValue"
                    SetPointValue(m_posNotToExceedValue, CP)

                Case "NOCashBackNote"
                    m_ValueNOCashBackNote = CP.Value
                    SetPointValue(m_PosNOCashBackNote, CP)

                Case "CheckItemNote1"
                    m_ValueCheckItemNote1 = CP.Value
                    SetPointValue(m_PosCheckItemNote1, CP)
                Case "CheckItemNote2"
                    m_ValueCheckItemNote2 = CP.Value
                    SetPointValue(m_PosCheckItemNote2, CP)
                Case "CheckItemNote3"
                    m_ValueCheckItemNote3 = CP.Value
                    SetPointValue(m_PosCheckItemNote3, CP)

                Case "CheckItemFirstQty"
                    SetPointValue(m_PosCheckItemFirstQty, CP)
                Case "CheckItemFirstUOM"
                    SetPointValue(m_PosCheckItemFirstUOM, CP)
                Case "CheckItemFirstDescription"
                    SetPointValue(m_PosCheckItemFirstDescription, CP)
                ' Offset rows supply a Y step per item row rather than an absolute location, but
                ' SetPointValue stores them the same way.
                Case "CheckItemOffset"
                    SetPointValue(m_PosCheckItemOffset, CP)
                Case "CheckItemSmallerOffset"
                    SetPointValue(m_PosCheckItemSmallerOffset, CP)
                Case "CheckItemFreeFormText"
                    SetPointValue(m_PosCheckItemFreeForm, CP)
                Case "VoidText"
                    SetPointValue(m_PosCheckItemVoidText, CP)

            End Select
        Next

        ' Written through the properties after the loop, so configuration rows cannot override
        ' these defaults.
        IncludeCheckDigit = False
        PrintMicr = True
        ' Used by the WPF path only; the names must match fonts installed on the machine for the
        ' FixedDocument to render as intended.
        m_courierFont = New System.Windows.Media.FontFamily("Courier New")
        m_micrFont = New System.Windows.Media.FontFamily("GnuMICR")

        ' Chooses which PrinterType value is handed to PclCommands.PrintMicrText for the whole
        ' job.
        Select Case SystemConfiguration.Current.StateFipsCode = 37 ' Nc
            Case True
                m_printerType = PrinterType.TroyHPLaserJetP3015
            Case Else
                m_printerType = PrinterType.SourceTechnologiesST9530
        End Select

    End Sub

    ''' <summary>
    ''' ByRef lets the caller pass the Point field itself. Because Point is a structure, a ByVal
    ''' parameter would update a copy and leave the field at (0,0).
    ''' </summary>
    Private Sub SetPointValue(ByRef pt As Point, Position As Model.Lookup.CheckPosition)
        pt.X = Position.xPosition
        pt.Y = Position.yPosition
    End Sub

    ''' <summary>
    ''' Appends one check's PCL text to sb at slot CheckNum. Labels and data are positioned one by
    ''' one through AppendString, then the free-form rows, the item rows, and finally the MICR line.
    ''' </summary>
    Private Sub PrintCheck(CheckNum As Integer, Check As Check, sb As StringBuilder)

        ' Slot offset: with a configured CheckHeight of 1100, the check in slot 2 is drawn 2200
        ' units below the coordinates stored for slot 0.
        Dim YPositionChange As Integer = (CheckNum * m_CheckHeight)
        Dim pt As New System.Drawing.Point
        ' pt is reused for every element, so both X and Y are set each time before AppendString
        ' reads it.
        If m_PosHStateHeading <> Nothing Then

            pt.Y = m_PosHStateHeading.Y + YPositionChange
            pt.X = m_PosHStateHeading.X
            AppendString(pt, m_ValueHStateHeading, sb, PrintFontSize.BoldFont)
        End If

        If m_PosHStateHeading1 <> Nothing Then

            pt.Y = m_PosHStateHeading1.Y + YPositionChange
            pt.X = m_PosHStateHeading1.X
            AppendString(pt, m_ValueHStateHeading1, sb, PrintFontSize.BoldFont)
        End If

        If m_PosHStateHeading2 <> Nothing Then

            pt.Y = m_PosHStateHeading2.Y + YPositionChange
            pt.X = m_PosHStateHeading2.X
            AppendString(pt, m_ValueHStateHeading2, sb, PrintFontSize.BoldFont)
        End If

        ' The two state-note lines use ExtraThinFont for WIC, SmallBoldFont for farmers market and
        ' BoldFont for CVV. ForcePay types print no state notes.
        Select Case m_FoodInstrumenttype
            Case FoodInstrumentType.WICFoodInstrument
                If m_PosHStateHeading <> Nothing Then
                    pt.Y = m_PosHStateNote.Y + YPositionChange
                    pt.X = m_PosHStateNote.X
                    AppendString(pt, m_ValueHStateNote, sb, PrintFontSize.ExtraThinFont)
                End If

                If m_PosHStateHeading1 <> Nothing Then
                    pt.Y = m_PosHStateNote1.Y + YPositionChange
                    pt.X = m_PosHStateNote1.X
                    AppendString(pt, m_ValueHStateNote1, sb, PrintFontSize.ExtraThinFont)
                End If

            Case FoodInstrumentType.FarmersMarketFoodInstrument
                If m_PosHStateHeading <> Nothing Then
                    pt.Y = m_PosHStateNote.Y + YPositionChange
                    pt.X = m_PosHStateNote.X
                    AppendString(pt, m_ValueHStateNote, sb, PrintFontSize.SmallBoldFont)
                End If

                If m_PosHStateHeading1 <> Nothing Then
                    pt.Y = m_PosHStateNote1.Y + YPositionChange
                    pt.X = m_PosHStateNote1.X
                    AppendString(pt, m_ValueHStateNote1, sb, PrintFontSize.SmallBoldFont)
                End If

            Case FoodInstrumentType.CashValueVoucher
                If m_PosHStateHeading <> Nothing Then
                    pt.Y = m_PosHStateNote.Y + YPositionChange
                    pt.X = m_PosHStateNote.X
                    AppendString(pt, m_ValueHStateNote, sb, PrintFontSize.BoldFont)
                End If

                If m_PosHStateHeading1 <> Nothing Then
                    pt.Y = m_PosHStateNote1.Y + YPositionChange
                    pt.X = m_PosHStateNote1.X
                    AppendString(pt, m_ValueHStateNote1, sb, PrintFontSize.BoldFont)
                End If

        End Select ' m_FoodInstrumenttype

        If m_PosHParentguardian1Name <> Nothing Then
            pt.Y = m_PosHParentguardian1Name.Y + YPositionChange
            pt.X = m_PosHParentguardian1Name.X
            AppendString(pt, m_ValueHParentguardian1Name, sb, PrintFontSize.SmallFont16)
        End If

        If m_PosParentguardian1Name <> Nothing Then
            pt.Y = m_PosParentguardian1Name.Y + YPositionChange
            pt.X = m_PosParentguardian1Name.X
            ' Names longer than 20 characters switch to SmallFont; a 25-character name prints
            ' smaller, while a 20-character name keeps the default font.
            If Not Check.ParentGuardian1Name Is Nothing AndAlso Check.ParentGuardian1Name.Length > 20 Then
                AppendString(pt, Check.ParentGuardian1Name, sb, PrintFontSize.SmallFont)
            Else
                AppendString(pt, Check.ParentGuardian1Name, sb)
            End If

        End If

        If m_PosHIssuedDate <> Nothing Then
            pt.Y = m_PosHIssuedDate.Y + YPositionChange
            pt.X = m_PosHIssuedDate.X
            AppendString(pt, m_ValueHIssuedDate, sb, PrintFontSize.SmallFont16)
        End If

        If m_PosIssuedDate <> Nothing Then
            pt.Y = m_PosIssuedDate.Y + YPositionChange
            pt.X = m_PosIssuedDate.X
            AppendString(pt, Check.IssuedDate, sb)
        End If

        If m_PosHLastDepositDate <> Nothing Then
            pt.Y = m_PosHLastDepositDate.Y + YPositionChange
            pt.X = m_PosHLastDepositDate.X
            AppendString(pt, m_ValueHLastDepositDate, sb, PrintFontSize.SmallFont16)
        End If

        If m_PosLastDepositDate <> Nothing Then
            pt.Y = m_PosLastDepositDate.Y + YPositionChange
            pt.X = m_PosLastDepositDate.X
            AppendString(pt, Check.LastDepositDate, sb)
        End If

        If m_PosHObligationAmount <> Nothing Then
            pt.Y = m_PosHObligationAmount.Y + YPositionChange
            pt.X = m_PosHObligationAmount.X
            AppendString(pt, m_ValueHObligationAmount, sb, PrintFontSize.SmallFont16)
        End If

        If m_PosObligationAmount <> Nothing Then
            pt.Y = m_PosObligationAmount.Y + YPositionChange
            pt.X = m_PosObligationAmount.X
            ' The amount and its spelled-out form both print in BoldFont.
            AppendString(pt, Check.ObligationAmount, sb, PrintFontSize.BoldFont)
        End If

        If m_PosObligationAmountInWords <> Nothing Then
            pt.Y = m_PosObligationAmountInWords.Y + YPositionChange
            pt.X = m_PosObligationAmountInWords.X
            AppendString(pt, Check.ObligationAmountInWords, sb, PrintFontSize.BoldFont)
        End If

        If m_PosParticipantNumber <> Nothing Then
            pt.Y = m_PosHParticipantNumber.Y + YPositionChange
            pt.X = m_PosHParticipantNumber.X
            AppendString(pt, m_ValueHParticipantNumber, sb, PrintFontSize.SmallFont16)
        End If

        If m_PosParticipantNumber <> Nothing Then
            pt.Y = m_PosParticipantNumber.Y + YPositionChange
            pt.X = m_PosParticipantNumber.X
            AppendString(pt, Check.ParticipantId, sb)
        End If

        If m_PosAgencyId <> Nothing Then
            pt.Y = m_PosAgencyId.Y + YPositionChange
            pt.X = m_PosAgencyId.X
            AppendString(pt, Check.AgencyId, sb)
        End If


        If m_PosClinicId <> Nothing Then
            pt.Y = m_PosClinicId.Y + YPositionChange
            pt.X = m_PosClinicId.X
            AppendString(pt, Check.ClinicId, sb)
        End If

        If m_PosClinicName <> Nothing Then
            pt.Y = m_PosClinicName.Y + YPositionChange
            pt.X = m_PosClinicName.X
            AppendString(pt, Check.ClinicName, sb)
        End If

        If m_PosAgentcyName <> Nothing Then
            pt.Y = m_PosAgentcyName.Y + YPositionChange
            pt.X = m_PosAgentcyName.X
            AppendString(pt, Check.AgencyName, sb)
        End If

        If m_PosHProgramSite <> Nothing Then
            pt.Y = m_PosHProgramSite.Y + YPositionChange
            pt.X = m_PosHProgramSite.X
            AppendString(pt, m_ValueHProgramSite, sb, PrintFontSize.SmallFont16)
        End If

        If m_PosProgramSite <> Nothing Then
            pt.Y = m_PosProgramSite.Y + YPositionChange
            pt.X = m_PosProgramSite.X
            AppendString(pt, Check.ProgramSite, sb)
        End If

        If m_PosSerialNumber <> Nothing Then
            pt.Y = m_PosHSerialNumber.Y + YPositionChange
            pt.X = m_PosHSerialNumber.X
            AppendString(pt, m_ValueHSerialNumber, sb, PrintFontSize.SmallFont16)
        End If


        If m_PosSerialNumber <> Nothing Then
            pt.Y = m_PosSerialNumber.Y + YPositionChange
            pt.X = m_PosSerialNumber.X
            AppendString(pt, Check.SerialNumber, sb)
        End If

        If m_PosHDateTransacted <> Nothing Then
            pt.Y = m_PosHDateTransacted.Y + YPositionChange
            pt.X = m_PosHDateTransacted.X
            AppendString(pt, m_ValueHDateTransacted, sb, PrintFontSize.SmallFont16)
        End If

        If m_PosHFirstDateToUse <> Nothing Then
            pt.Y = m_PosHFirstDateToUse.Y + YPositionChange
            pt.X = m_PosHFirstDateToUse.X
            AppendString(pt, m_ValueHFirstDateToUse, sb, PrintFontSize.SmallFont16)
        End If

        If m_PosHFirstDateToUse1 <> Nothing Then
            pt.Y = m_PosHFirstDateToUse1.Y + YPositionChange
            pt.X = m_PosHFirstDateToUse1.X
            AppendString(pt, m_ValueHFirstDateToUse1, sb, PrintFontSize.BoldFont)
        End If

        If m_PosFirstDateToUse <> Nothing Then
            pt.Y = m_PosFirstDateToUse.Y + YPositionChange
            pt.X = m_PosFirstDateToUse.X
            AppendString(pt, Check.FDTU, sb)
        End If

        If m_PosFirstDateToUse1 <> Nothing Then
            pt.Y = m_PosFirstDateToUse1.Y + YPositionChange
            pt.X = m_PosFirstDateToUse1.X
            ' Same FDTU value as the line above, reformatted by GetAbbreviatedDateString;
            ' unparseable text prints unchanged.
            AppendString(pt, GetAbbreviatedDateString(Check.FDTU), sb)
        End If

        If m_PosFirstDateToUse2 <> Nothing Then
            pt.Y = m_PosFirstDateToUse2.Y + YPositionChange
            pt.X = m_PosFirstDateToUse2.X
            AppendString(pt, GetAbbreviatedDateString(Check.FDTU), sb, PrintFontSize.BoldFont)
        End If

        If m_PosHLastUseDate <> Nothing Then
            pt.Y = m_PosHLastUseDate.Y + YPositionChange
            pt.X = m_PosHLastUseDate.X
            AppendString(pt, m_ValueHLastUseDate, sb, PrintFontSize.SmallFont16)
        End If

        If m_PosHLastUseDate1 <> Nothing Then
            pt.Y = m_PosHLastUseDate1.Y + YPositionChange
            pt.X = m_PosHLastUseDate1.X
            AppendString(pt, m_ValueHLastUseDate1, sb, PrintFontSize.SmallFont16)
        End If

        If m_PosLastUseDate <> Nothing Then
            pt.Y = m_PosLastUseDate.Y + YPositionChange
            pt.X = m_PosLastUseDate.X
            AppendString(pt, Check.LDTU, sb)
        End If

        If m_PosLastUseDate1 <> Nothing Then
            pt.Y = m_PosLastUseDate1.Y + YPositionChange
            pt.X = m_PosLastUseDate1.X
            AppendString(pt, GetAbbreviatedDateString(Check.LDTU), sb)
        End If

        If m_PosPrintedDate <> Nothing Then
            pt.Y = m_PosPrintedDate.Y + YPositionChange
            pt.X = m_PosPrintedDate.X
            ' PrintedDate is printed as the text held in the Check, with no reformatting.
            AppendString(pt, Check.PrintedDate, sb)
        End If

        If m_PosHStampNote <> Nothing Then
            pt.Y = m_PosHStampNote.Y + YPositionChange
            pt.X = m_PosHStampNote.X
            AppendString(pt, m_ValueHStampNote, sb, PrintFontSize.SuperExtraThinFont)
        End If

        If m_PosHStampNote1 <> Nothing Then
            pt.Y = m_PosHStampNote1.Y + YPositionChange
            pt.X = m_PosHStampNote1.X
            AppendString(pt, m_ValueHStampNote1, sb, PrintFontSize.SmallFont16)
        End If

        If m_PosHPayExactly <> Nothing Then
            pt.Y = m_PosHPayExactly.Y + YPositionChange
            pt.X = m_PosHPayExactly.X
            AppendString(pt, m_ValueHPayExactly, sb)
        End If

        If m_PosPayExactAmount <> Nothing Then
            pt.Y = m_PosPayExactAmount.Y + YPositionChange
            pt.X = m_PosPayExactAmount.X
            ' The amount text comes from the Check; the dollar sign is a separate label placed at
            ' its own configured point.
            AppendString(pt, Check.PayExactAmount, sb)
        End If

        If m_PosHPayExactlyDollarSign <> Nothing Then
            pt.Y = m_PosHPayExactlyDollarSign.Y + YPositionChange
            pt.X = m_PosHPayExactlyDollarSign.X
            AppendString(pt, m_ValueHPayExactlyDollarSign, sb)
        End If

        If m_PosHCorrectedAmount <> Nothing Then
            pt.Y = m_PosHCorrectedAmount.Y + YPositionChange
            pt.X = m_PosHCorrectedAmount.X
            AppendString(pt, m_ValueHCorrectedAmount, sb, PrintFontSize.SmallFont16)
        End If

        If m_PosHRedeemableNote1 <> Nothing Then
            pt.Y = m_PosHRedeemableNote1.Y + YPositionChange
            pt.X = m_PosHRedeemableNote1.X
            AppendString(pt, m_ValueHRedeemableNote1, sb, PrintFontSize.SmallFont16)
        End If

        If m_PosHRedeemableNote2 <> Nothing Then
            pt.Y = m_PosHRedeemableNote2.Y + YPositionChange
            pt.X = m_PosHRedeemableNote2.X
            AppendString(pt, m_ValueHRedeemableNote2, sb, PrintFontSize.SmallFont18)
        End If

        If m_PosHVoidIfnotDepositedNote1 <> Nothing Then
            pt.Y = m_PosHVoidIfnotDepositedNote1.Y + YPositionChange
            pt.X = m_PosHVoidIfnotDepositedNote1.X
            AppendString(pt, m_ValueHVoidIfnotDepositedNote1, sb, PrintFontSize.SmallFont18)
        End If

        If m_PosHVoidIfnotDepositedNote2 <> Nothing Then
            pt.Y = m_PosHVoidIfnotDepositedNote2.Y + YPositionChange
            pt.X = m_PosHVoidIfnotDepositedNote2.X
            AppendString(pt, m_ValueHVoidIfnotDepositedNote2, sb, PrintFontSize.SmallFont16)
        End If

        If m_PosHVoidIfnotDepositedNote3 <> Nothing Then
            pt.Y = m_PosHVoidIfnotDepositedNote3.Y + YPositionChange
            pt.X = m_PosHVoidIfnotDepositedNote3.X
            AppendString(pt, m_ValueHVoidIfnotDepositedNote3, sb, PrintFontSize.SmallFont16)
        End If

        If m_PosHSignatureCross <> Nothing Then
            pt.Y = m_PosHSignatureCross.Y + YPositionChange
            pt.X = m_PosHSignatureCross.X
            AppendString(pt, m_ValueHSignatureCross, sb)
        End If

        If m_PosHSignatureNote <> Nothing Then
            pt.Y = m_PosHSignatureNote.Y + YPositionChange
            pt.X = m_PosHSignatureNote.X
            AppendString(pt, m_ValueHSignatureNote, sb, PrintFontSize.SuperExtraThinFont)
        End If

        If m_PosHSignatureNote1 <> Nothing Then
            pt.Y = m_PosHSignatureNote1.Y + YPositionChange
            pt.X = m_PosHSignatureNote1.X
            AppendString(pt, m_ValueHSignatureNote1, sb, PrintFontSize.SmallBoldFont)
        End If

        If m_PosCVVCheckItem1 <> Nothing Then
            pt.Y = m_PosCVVCheckItem1.Y + YPositionChange
            pt.X = m_PosCVVCheckItem1.X
            AppendString(pt, m_ValueCVVCheckItem1, sb)
        End If

        If m_PosCVVCheckItem2 <> Nothing Then
            pt.Y = m_PosCVVCheckItem2.Y + YPositionChange
            pt.X = m_PosCVVCheckItem2.X
            AppendString(pt, m_ValueCVVCheckItem2, sb)
        End If

        If m_posCVVCashValue <> Nothing Then
            pt.Y = m_posCVVCashValue.Y + YPositionChange
            pt.X = m_posCVVCashValue.X
            ' CashValue prints in BoldFont for the cash-value position.
            AppendString(pt, Check.CashValue, sb, PrintFontSize.BoldFont)
        End If

        If m_posNotToExceedValue <> Nothing Then
            pt.Y = m_posNotToExceedValue.Y + YPositionChange
            pt.X = m_posNotToExceedValue.X
            AppendString(pt, Check.CashValue, sb, PrintFontSize.BoldFont)
        End If

        If m_PosNOCashBackNote <> Nothing Then
            pt.Y = m_PosNOCashBackNote.Y + YPositionChange
            pt.X = m_PosNOCashBackNote.X
            AppendString(pt, m_ValueNOCashBackNote, sb, PrintFontSize.SmallBoldFont)
        End If

        If m_PosCheckItemNote1 <> Nothing Then
            pt.Y = m_PosCheckItemNote1.Y + YPositionChange
            pt.X = m_PosCheckItemNote1.X
            AppendString(pt, m_ValueCheckItemNote1, sb, PrintFontSize.SmallFont16)
        End If

        If m_PosCheckItemNote2 <> Nothing Then
            pt.Y = m_PosCheckItemNote2.Y + YPositionChange
            pt.X = m_PosCheckItemNote2.X
            AppendString(pt, m_ValueCheckItemNote2, sb, PrintFontSize.SmallFont16)
        End If

        If m_PosCheckItemNote3 <> Nothing Then
            pt.Y = m_PosCheckItemNote3.Y + YPositionChange
            pt.X = m_PosCheckItemNote3.X
            AppendString(pt, m_ValueCheckItemNote3, sb, PrintFontSize.SmallFont16)
        End If

        ' A second, plain-text copy of the routing number in the normal font, separate from the
        ' MICR routing segment below.
        If m_PosRountingNumber1 <> Nothing Then
            pt.Y = m_PosRountingNumber1.Y + YPositionChange
            pt.X = m_PosRountingNumber1.X
            AppendString(pt, Check.RountingNumber, sb)
        End If

        If m_PosHPayToVendorInfo <> Nothing Then
            pt.Y = m_PosHPayToVendorInfo.Y + YPositionChange
            pt.X = m_PosHPayToVendorInfo.X
            AppendString(pt, m_ValueHPayToVendorInfo, sb)
        End If

        If m_PosHPaymentForFI <> Nothing Then
            pt.Y = m_PosHPaymentForFI.Y + YPositionChange
            pt.X = m_PosHPaymentForFI.X
            AppendString(pt, m_ValueHPaymentForFI, sb)
        End If

        If m_PosHVendorNumber <> Nothing Then
            pt.Y = m_PosHVendorNumber.Y + YPositionChange
            pt.X = m_PosHVendorNumber.X
            AppendString(pt, m_ValueHVendorNumber, sb)
        End If

        If m_PosVendorNumber <> Nothing Then
            pt.Y = m_PosVendorNumber.Y + YPositionChange
            pt.X = m_PosVendorNumber.X
            AppendString(pt, Check.VendorNumber, sb)
        End If

        If m_PosPayToVendorName <> Nothing Then
            pt.Y = m_PosPayToVendorName.Y + YPositionChange
            pt.X = m_PosPayToVendorName.X
            AppendString(pt, Check.VendorName, sb)
        End If

        If m_PosPayToVendorAddress1 <> Nothing Then
            pt.Y = m_PosPayToVendorAddress1.Y + YPositionChange
            pt.X = m_PosPayToVendorAddress1.X
            AppendString(pt, Check.VendorAddress1, sb)
        End If

        If m_PosPayToVendorAddress2 <> Nothing Then
            pt.Y = m_PosPayToVendorAddress2.Y + YPositionChange
            pt.X = m_PosPayToVendorAddress2.X
            AppendString(pt, Check.VendorAddress2, sb)
        End If

        If m_PosPaymentForFI <> Nothing Then
            pt.Y = m_PosPaymentForFI.Y + YPositionChange
            pt.X = m_PosPaymentForFI.X
            AppendString(pt, Check.FoodInstrumenttoPayfor, sb)
        End If


        ' Free-form rows are numbered separately from item rows. Both counters start at 0, but
        ' each set of rows is measured from its own base point.
        Dim FreeFormCounter As Integer = 0
        '11:44 AM 3/15/2012   Here is the new free form text code
        If Not String.IsNullOrEmpty(Check.FreeFormText) Then
            Dim SpaceLengthBeforeBreak = 40 '   There are 2 spaces to sacrifice - double spaces break the print. 50 was an overflow, at 45 it printed wrong at times
            Dim SpaceLengthBeforeCutoff = 25 'Considered the number to be 25 because the check items area doesn't fit more than 80 character anyways
            Dim tempFreeForm As String = String.Empty
            Dim tempFreeFormToPrint As String
            ' Text beyond 300 characters is dropped before wrapping.
            If Check.FreeFormText.Length > 300 Then 'You can print only 380ish characters on a check, we removed 80 extra
                tempFreeFormToPrint = Check.FreeFormText.Substring(0, 300)
            Else
                tempFreeFormToPrint = Check.FreeFormText

            End If
            ' Wrap trace for "Whole grain bread only, any brand, sixteen ounces" (49 chars): the
            ' first space is at 5, so "Whole " prints on row 0; 43 chars remain, and "grain "
            ' prints on row 1; the remaining 37 chars are at most 40, so the loop ends and they
            ' print on row 2.
            While tempFreeFormToPrint.Length > SpaceLengthBeforeBreak 'We check if the character count is over the number of characters a row is allowed to print

                ' Searches from the start of the remaining text, so each pass cuts at the first
                ' space, not the last space within 40 characters.
                Dim indexOfNewLine = tempFreeFormToPrint.IndexOf(Space(1))

                ' With no space, or the first space past index 40, the row is cut at index 40. A
                ' 100-character string with no spaces becomes rows of 41, 41 and 18 characters.
                If indexOfNewLine = -1 Or indexOfNewLine > (SpaceLengthBeforeBreak) Then 'We already know we exceed the length limit, so why are we looking for another space
                    If tempFreeFormToPrint.Length > SpaceLengthBeforeBreak Then
                        indexOfNewLine = SpaceLengthBeforeBreak
                    Else
                        indexOfNewLine = tempFreeFormToPrint.Length - 1
                    End If
                End If

                ' The cut includes the character at indexOfNewLine, so the breaking space stays at
                ' the end of the printed row and is not carried into the next one.
                tempFreeForm = tempFreeFormToPrint.Substring(0, indexOfNewLine + 1)
                tempFreeFormToPrint = tempFreeFormToPrint.Remove(0, indexOfNewLine + 1)
                If Not String.IsNullOrEmpty(tempFreeForm) Then
                    PrintCheckItem(CheckNum, FreeFormCounter, sb, tempFreeForm)
                    FreeFormCounter += 1
                End If

            End While
            ' Prints whatever the loop left behind, which is 40 characters or fewer, on the next
            ' free-form row.
            If tempFreeFormToPrint.Length <= SpaceLengthBeforeBreak Then
                If Not String.IsNullOrEmpty(tempFreeFormToPrint) Then
                    PrintCheckItem(CheckNum, FreeFormCounter, sb, tempFreeFormToPrint)
                End If
            End If
        End If

        ' Elements are cast with DirectCast, so each entry must be a boxed CheckItem.
        If Not Check.ItemsOnCheck Is Nothing Then
            Dim ItemCounter As Integer = 0

            For Each CheckItemObject In Check.ItemsOnCheck
                Dim Item = DirectCast(CheckItemObject, CheckItem)
                ' SmallFont16 makes PrintCheckItem step rows by m_PosCheckItemSmallerOffset.Y.
                ' With a step of 50, three items land at 0, 50 and 100 below the first-item row.
                PrintCheckItem(CheckNum, ItemCounter, Item.Quantity, Item.UOM, Item.Description, sb, PrintFontSize.SmallFont16)
                ItemCounter += 1
            Next


            If Check.ItemsOnCheck.Count > 0 Then
                ' The END OF LIST text is passed as the UOM argument, so it prints at the UOM
                ' column on the row after the last item.
                PrintCheckItem(CheckNum, ItemCounter, "", "END OF LIST...VOID IF ALTERED", "", sb, PrintFontSize.SmallFont16)
                ItemCounter += 1
                ' With 8 or fewer items the dash row uses SmallFont and so the larger step. For 3
                ' items, a regular offset of 60 puts it at row 4 × 60 = 240, below the END row at
                ' 150.
                If Check.ItemsOnCheck.Count <= 8 Then
                    PrintCheckItem(CheckNum, ItemCounter, "", "", "-------------------------", sb, PrintFontSize.SmallFont)
                Else
                    PrintCheckItem(CheckNum, ItemCounter, "", "", "-------------------------", sb, PrintFontSize.SmallFont16)
                End If
            End If

        End If

        ' Font-selection sequence appended after the item rows, before the MICR segments.
        sb.Append("" & ChrW(27) & "(s4099t0b10H")

        ' Segments are appended serial first, then account, then routing, each at its configured
        ' point shifted by the slot offset.
        If m_PrintMicr Then
            Dim RIofSerialNumber As Integer = 0 'rightindent of serial number
            Dim RImicrtopofSerial As Integer = 0 'rightindent of serial number top

            ' The serial X is pulled left by 75 × (length + 2). An 8-digit serial with X = 3000
            ' starts at 3000 − 750 = 2250. The RI variables are 0 and add nothing.
            Dim MicrText As New StringBuilder
            'Orderbyseratal serial acct resl(resl being routing number) confirmed correct
            MicrText.Append(PclCommands.PrintMicrText(m_PosMicrSerialNumber.X - (m_CharWidthAt600Dpi * (Check.SerialNumber.Length + 2)) + RIofSerialNumber, m_PosMicrSerialNumber.Y + YPositionChange + RImicrtopofSerial, Check.SerialNumber, MicrSegmentType.SerialNumber, m_printerType))
            ' The account segment starts at its configured X; IncludeCheckDigit has no effect on
            ' this PCL output.
            MicrText.Append(PclCommands.PrintMicrText(m_PosAccountNumber.X + RIofSerialNumber, m_PosAccountNumber.Y + YPositionChange + RImicrtopofSerial, Check.AccountNumber, MicrSegmentType.AccountNumber, m_printerType))
            ' The routing segment uses the value from Check.RountingNumber, the same value printed
            ' as text at m_PosRountingNumber1.
            MicrText.Append(PclCommands.PrintMicrText(m_PosRountingNumber.X + RIofSerialNumber, m_PosRountingNumber.Y + YPositionChange + RImicrtopofSerial, Check.RountingNumber, MicrSegmentType.RoutingNumber, m_printerType))

            sb.Append(MicrText.ToString)

        End If


    End Sub
    ''' <summary>
    ''' Marks a slot as void in the PCL output: it writes VOID at the PayExactAmount point. If that
    ''' point is not configured, nothing is appended for the slot.
    ''' </summary>
    Private Sub PrintVoidCheck(CheckNum As Integer, sb As StringBuilder)

        Dim YPositionChange As Integer = (CheckNum * m_CheckHeight)


        Dim pt As New System.Drawing.Point
        If m_PosPayExactAmount <> Nothing Then
            pt.Y = m_PosPayExactAmount.Y + YPositionChange
            pt.X = m_PosPayExactAmount.X
            ' Positions the cursor, emits a space, selects a font, then prints the word VOID.
            sb.Append("" & ChrW(27) & "*p" & pt.X & "x" & pt.Y & "Y " & ChrW(27) & "(s4099t3b4HVOID")
        End If

    End Sub
    ''' <summary>
    ''' Prints one item row of three columns (quantity, UOM, description) in one font. Qty must not
    ''' be Nothing, because Trim is called on it.
    ''' </summary>
    Private Sub PrintCheckItem(CheckOnPage As Integer, ItemOnCheck As Integer, Qty As String, UOM As String, Description As String, sb As StringBuilder, Optional printFontSize As PrintFontSize = PrintFontSize.NormalFont)

        Dim pt As New System.Drawing.Point
        Dim YPositionChange As Integer
        ' The row step depends on the font: SmallFont16 uses the smaller offset and any other font
        ' the regular one, both added to the slot offset.
        Select Case printFontSize
            Case PrintFontSize.SmallFont16
                YPositionChange = (CheckOnPage * m_CheckHeight + (ItemOnCheck * m_PosCheckItemSmallerOffset.Y))
            Case Else
                YPositionChange = (CheckOnPage * m_CheckHeight + (ItemOnCheck * m_PosCheckItemOffset.Y))
        End Select

        pt.Y = m_PosCheckItemFirstQty.Y + YPositionChange
        ' Quantities longer than two characters after trimming, such as "12.5", start 20 units
        ' further left than short ones like "2".
        If Qty.Trim.Length > 2 Then
            pt.X = m_PosCheckItemFirstQty.X - 20
        Else
            pt.X = m_PosCheckItemFirstQty.X
        End If
        AppendString(pt, Qty, sb, printFontSize)

        pt.Y = m_PosCheckItemFirstUOM.Y + YPositionChange
        pt.X = m_PosCheckItemFirstUOM.X
        AppendString(pt, UOM, sb, printFontSize)

        pt.Y = m_PosCheckItemFirstDescription.Y + YPositionChange
        pt.X = m_PosCheckItemFirstDescription.X
        AppendString(pt, Description, sb, printFontSize)

    End Sub
    ''' <summary>
    ''' Places one wrapped free-form row under m_PosCheckItemFreeForm, stepping by the regular item
    ''' offset, in the default font.
    ''' </summary>
    Private Sub PrintCheckItem(CheckOnPage As Integer, ItemOnCheck As Integer, sb As StringBuilder, freeFormText As String)

        Dim pt As New System.Drawing.Point
        Dim YPositionChange As Integer
        YPositionChange = (CheckOnPage * m_CheckHeight + (ItemOnCheck * m_PosCheckItemOffset.Y))

        pt.Y = m_PosCheckItemFreeForm.Y + YPositionChange
        pt.X = m_PosCheckItemFreeForm.X
        AppendString(pt, freeFormText, sb)
    End Sub
    Private Sub AppendMicr(position As System.Drawing.Point, value As String, sb As StringBuilder)
        If SystemConfiguration.Current.StateFipsCode = 37 Then
            sb.Append("" & ChrW(27) & "*p" & position.X & "x" & position.Y & "Y" & ChrW(27) & "(0Q" & ChrW(27) & "(s1p12v0s0b0T" & ChrW(27) & "&k" & "15H" & " " & value & ChrW(27) & "(3@")
        Else
            sb.Append("" & ChrW(27) & "*p" & position.X & "x" & position.Y & "Y" & ChrW(27) & "(30802X" & ChrW(27) & "&k" & "15H" & " " & value & ChrW(27) & "(3@")

        End If

    End Sub

    ''' <summary>
    ''' Each member maps to a PCL font sequence in AppendString and to TextBlock settings in
    ''' GetPrintCheckTextControl. MicrFont has no PCL mapping, and SmallFont16 also selects the
    ''' smaller row step.
    ''' </summary>
    Private Enum PrintFontSize
        NormalFont
        BoldFont
        SmallFont
        SmallFont16
        SmallFont18
        ExtraThinFont
        SmallBoldFont
        SuperExtraThinFont
        MicrFont
    End Enum

    ''' <summary>
    ''' Appends a cursor-position command, a space, an optional font command and the text. A Nothing
    ''' value appends nothing after the prefix, because VB string concatenation treats Nothing as
    ''' empty.
    ''' </summary>
    Private Sub AppendString(position As System.Drawing.Point, value As String, sb As StringBuilder, Optional printFontSize As PrintFontSize = PrintFontSize.NormalFont)
        ' The PCL font sequences differ only in the numbers before "b" and "H". MicrFont falls
        ' through with no font command, so the previously selected font stays active.
        Select Case printFontSize
            Case PrintFontSize.NormalFont
                value = ChrW(27) & "(s4099t0b12H" & value

            Case PrintFontSize.BoldFont
                value = ChrW(27) & "(s4099t3b12H" & value

            Case PrintFontSize.SmallFont
                value = ChrW(27) & "(s4099t0b14H" & value

            Case PrintFontSize.SmallFont16
                value = ChrW(27) & "(s4099t0b16H" & value

            Case PrintFontSize.SmallFont18
                value = ChrW(27) & "(s4099t0b18H" & value

            Case PrintFontSize.ExtraThinFont
                value = ChrW(27) & "(s4099t-6b20H" & value

            Case PrintFontSize.SmallBoldFont
                value = ChrW(27) & "(s4099t3b14H" & value

            Case PrintFontSize.SuperExtraThinFont
                value = ChrW(27) & "(s4099t-6b25H" & value

        End Select ' printFontSize

        ' Coordinates are written as plain integers in the unit set by PrintChecks.
        sb.Append("" & ChrW(27) & "*p" & position.X & "x" & position.Y & "Y " & value)
    End Sub
    ''' <summary>
    ''' Reformats a date string to an abbreviated month, a two-digit day, a comma and a four-digit
    ''' year with no space after the comma. Both parsing and formatting use the current culture.
    ''' </summary>
    Private Function GetAbbreviatedDateString(datetoUse As String) As String
        Dim d As DateTime
        ' A failed parse leaves d at DateTime.MinValue, which equals Nothing for a DateTime.
        ' Unparseable or Nothing input is therefore returned unchanged, as is any string that
        ' parses to MinValue.
        DateTime.TryParse(datetoUse, d)
        If d = Nothing Then
            Return datetoUse
        End If

        ' The text is parsed a second time here rather than formatting d.
        Return String.Format("{0:MMM dd,yyyy}", Convert.ToDateTime(datetoUse))
    End Function
    ''' <summary>
    ''' Builds the full job text: a PJL header, PCL page setup, each check in its slot with form
    ''' feeds between sheets, void padding for the last sheet, and a PJL trailer. Checks must be set
    ''' first.
    ''' </summary>
    Public Function PrintChecks() As String
        Dim sb As New StringBuilder
        ' Declares the flash resource with the printer password as its lock. The LDELETEPASSWORD
        ' line in the trailer refers to the same resource.
        sb.Append(ChrW(27) & "%-12345X@PJL LDECLARE LRESOURCE:" & Chr(34) & "flash:" & Chr(34) & " LRWLOCK=" & Chr(34)).Append(m_PrinterPassword).Append(Chr(34)).Append(vbLf)
        'External file Code for HP Printer
        sb.Append("@PJL MICRJOB").Append(vbLf)
        sb.Append("@PJL ENTER LANGUAGE = PCL").Append(vbLf)

        ' Opens a PCL &l command that later appends continue with lowercase parameters until
        ' "6d1e64F". Nothing else may be appended between this line and that one.
        sb.Append(ChrW(27) & "&l2a")
        If SystemConfiguration.Current.StateFipsCode = 37 Then
            If m_TrayNumber IsNot Nothing Then
                ' For FIPS code 37, trays 2, 3 and 4 are sent as 1, 5 and 6. Any other number,
                ' including 1, adds no tray fragment.
                Select Case m_TrayNumber
                    Case 2
                        sb.Append("1h")
                    Case 3
                        sb.Append("5h")
                    Case 4
                        sb.Append("6h")
                End Select
            End If
        Else
            If m_TrayNumber IsNot Nothing Then
                ' Other states send the tray number unchanged; tray 3 becomes "3h".
                sb.Append(m_TrayNumber.Value.ToString).Append("h")
            End If
        End If
        sb.Append("6d1e64F")
        ' Sets the PCL unit of measure to 600 per inch, which is how every position and
        ' m_CheckHeight are read in this job.
        sb.Append(ChrW(27) & "&u600D")
        Dim CheckOnPage As Integer = 0
        Dim items As Integer = 0
        ' The loop counts with i but reads the list through m_CheckCount. That field is
        ' shared with PrintChecksUsingFixedDocument and restarts at 0 for each call.
        m_CheckCount = 0
        ' i only bounds the loop; the item is read through m_CheckCount, which advances in step
        ' with i.
        For i = 0 To m_Checks.Count - 1

            If CheckOnPage = 0 Then
                ' The overlay is requested at the start of each sheet, before the first check on
                ' it, and only when an overlay id was set.
                If m_OverlayId > 0 Then
                    sb.Append(ChrW(27) & "&f").Append(m_OverlayId).Append("y3X")
                End If
            End If

            Dim cCheck As Check

            ' Unboxes a copy of the structure, so changes to cCheck would not reach the list.
            cCheck = CType(m_Checks.Item(m_CheckCount), Check)

            ' A voided check prints only the VOID marker in its slot and none of its other data.
            If cCheck.IsVoided Then
                PrintVoidCheck(CheckOnPage, sb)
            Else
                PrintCheck(CheckOnPage, cCheck, sb)
            End If

            ' With 3 checks per page and 5 checks, slots run 0,1,2, then a form feed, then 0,1.
            ' The overlay is emitted before checks 1 and 4.
            If CheckOnPage = m_ChecksPerPage - 1 Then
                sb.Append("" & ChrW(12))
                CheckOnPage = 0
            Else
                CheckOnPage += 1

            End If
            m_CheckCount += 1
        Next i

        ' Continuing that example, the loop ends at slot 2, so one void marker fills slot 2. A run
        ' that exactly fills its last sheet ends at 0 and gets no padding.
        If CheckOnPage <> 0 And CheckOnPage <= m_ChecksPerPage - 1 Then
            While CheckOnPage <= m_ChecksPerPage - 1
                PrintVoidCheck(CheckOnPage, sb)
                CheckOnPage += 1
            End While
        End If

        ' Trailer: releases the flash password, sends a universal exit, then ends the job.
        sb.Append(ChrW(27) & "%-12345X@PJL LDELETEPASSWORD LRESOURCE:" & Chr(34) & "flash:" & Chr(34)).Append(vbLf)
        sb.Append(ChrW(27) & "%-12345X").Append(vbLf)
        sb.Append(ChrW(27) & "%u0S")

        Return sb.ToString

    End Function

    ''' <summary>
    ''' WPF counterpart of PrintCheck: adds TextBlocks to fixedPage at the same configured points.
    ''' It has no HStateHeading2, NotToExceedValue, HVoidIfnotDepositedNote3 or END OF LIST row, and
    ''' it builds the MICR text itself.
    ''' </summary>
    Private Sub PrintCheckOnFixedPage(CheckNum As Integer, Check As Check, ByRef fixedPage As FixedPage)

        ' Uses m_CheckHeight as set by PrintChecksUsingFixedDocument, which is 350, for the slot
        ' offset.
        Dim YPositionChange As Integer = (CheckNum * m_CheckHeight)
        Dim pt As New System.Drawing.Point
        If m_PosHStateHeading <> Nothing Then

            pt.Y = m_PosHStateHeading.Y + YPositionChange
            pt.X = m_PosHStateHeading.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHStateHeading, PrintFontSize.BoldFont))

        End If

        If m_PosHStateHeading1 <> Nothing Then
            pt.Y = m_PosHStateHeading1.Y + YPositionChange
            pt.X = m_PosHStateHeading1.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHStateHeading1, PrintFontSize.BoldFont))
        End If


        Select Case m_FoodInstrumenttype
            Case FoodInstrumentType.WICFoodInstrument
                If m_PosHStateHeading <> Nothing Then
                    pt.Y = m_PosHStateNote.Y + YPositionChange
                    pt.X = m_PosHStateNote.X
                    fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHStateNote, PrintFontSize.ExtraThinFont))
                End If

                If m_PosHStateHeading1 <> Nothing Then
                    pt.Y = m_PosHStateNote1.Y + YPositionChange
                    pt.X = m_PosHStateNote1.X
                    fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHStateNote1, PrintFontSize.ExtraThinFont))
                End If

            Case FoodInstrumentType.FarmersMarketFoodInstrument
                If m_PosHStateHeading <> Nothing Then
                    pt.Y = m_PosHStateNote.Y + YPositionChange
                    pt.X = m_PosHStateNote.X
                    fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHStateNote, PrintFontSize.SmallBoldFont))
                End If

                If m_PosHStateHeading1 <> Nothing Then
                    pt.Y = m_PosHStateNote1.Y + YPositionChange
                    pt.X = m_PosHStateNote1.X
                    fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHStateNote1, PrintFontSize.SmallBoldFont))
                End If

            Case FoodInstrumentType.CashValueVoucher
                If m_PosHStateHeading <> Nothing Then
                    pt.Y = m_PosHStateNote.Y + YPositionChange
                    pt.X = m_PosHStateNote.X
                    fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHStateNote, PrintFontSize.BoldFont))
                End If

                If m_PosHStateHeading1 <> Nothing Then
                    pt.Y = m_PosHStateNote1.Y + YPositionChange
                    pt.X = m_PosHStateNote1.X
                    fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHStateNote1, PrintFontSize.BoldFont))
                End If

        End Select ' m_FoodInstrumenttype

        If m_PosHParentguardian1Name <> Nothing Then
            pt.Y = m_PosHParentguardian1Name.Y + YPositionChange
            pt.X = m_PosHParentguardian1Name.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHParentguardian1Name, PrintFontSize.SmallFont16))

        End If

        If m_PosParentguardian1Name <> Nothing Then
            pt.Y = m_PosParentguardian1Name.Y + YPositionChange
            pt.X = m_PosParentguardian1Name.X
            ' Same 20-character rule as the PCL path; longer names use SmallFont.
            If Not Check.ParentGuardian1Name Is Nothing AndAlso Check.ParentGuardian1Name.Length > 20 Then
                fixedPage.Children.Add(GetPrintCheckTextControl(pt, Check.ParentGuardian1Name, PrintFontSize.SmallFont))
            Else
                fixedPage.Children.Add(GetPrintCheckTextControl(pt, Check.ParentGuardian1Name, PrintFontSize.NormalFont))
            End If

        End If

        If m_PosHIssuedDate <> Nothing Then
            pt.Y = m_PosHIssuedDate.Y + YPositionChange
            pt.X = m_PosHIssuedDate.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHIssuedDate, PrintFontSize.SmallFont16))
        End If

        If m_PosIssuedDate <> Nothing Then
            pt.Y = m_PosIssuedDate.Y + YPositionChange
            pt.X = m_PosIssuedDate.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, Check.IssuedDate))
        End If

        If m_PosHLastDepositDate <> Nothing Then
            pt.Y = m_PosHLastDepositDate.Y + YPositionChange
            pt.X = m_PosHLastDepositDate.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHLastDepositDate, PrintFontSize.SmallFont16))
        End If

        If m_PosLastDepositDate <> Nothing Then
            pt.Y = m_PosLastDepositDate.Y + YPositionChange
            pt.X = m_PosLastDepositDate.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, Check.LastDepositDate))
        End If

        If m_PosHObligationAmount <> Nothing Then
            pt.Y = m_PosHObligationAmount.Y + YPositionChange
            pt.X = m_PosHObligationAmount.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHObligationAmount, PrintFontSize.SmallFont16))
        End If

        If m_PosObligationAmount <> Nothing Then
            pt.Y = m_PosObligationAmount.Y + YPositionChange
            pt.X = m_PosObligationAmount.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, Check.ObligationAmount, PrintFontSize.BoldFont))
        End If


        If m_PosObligationAmountInWords <> Nothing Then
            pt.Y = m_PosObligationAmountInWords.Y + YPositionChange
            pt.X = m_PosObligationAmountInWords.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, Check.ObligationAmountInWords, PrintFontSize.BoldFont))
        End If

        If m_PosParticipantNumber <> Nothing Then
            pt.Y = m_PosHParticipantNumber.Y + YPositionChange
            pt.X = m_PosHParticipantNumber.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHParticipantNumber, PrintFontSize.SmallFont16))
        End If

        If m_PosParticipantNumber <> Nothing Then
            pt.Y = m_PosParticipantNumber.Y + YPositionChange
            pt.X = m_PosParticipantNumber.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, Check.ParticipantId))
        End If

        If m_PosAgencyId <> Nothing Then
            pt.Y = m_PosAgencyId.Y + YPositionChange
            pt.X = m_PosAgencyId.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, Check.AgencyId))
        End If


        If m_PosClinicId <> Nothing Then
            pt.Y = m_PosClinicId.Y + YPositionChange
            pt.X = m_PosClinicId.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, Check.ClinicId))
        End If

        If m_PosClinicName <> Nothing Then
            pt.Y = m_PosClinicName.Y + YPositionChange
            pt.X = m_PosClinicName.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, Check.ClinicName))
        End If

        If m_PosAgentcyName <> Nothing Then
            pt.Y = m_PosAgentcyName.Y + YPositionChange
            pt.X = m_PosAgentcyName.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, Check.AgencyName))
        End If

        If m_PosHProgramSite <> Nothing Then
            pt.Y = m_PosHProgramSite.Y + YPositionChange
            pt.X = m_PosHProgramSite.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHProgramSite, PrintFontSize.SmallFont16))
        End If

        If m_PosProgramSite <> Nothing Then
            pt.Y = m_PosProgramSite.Y + YPositionChange
            pt.X = m_PosProgramSite.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, Check.ProgramSite))
        End If

        If m_PosSerialNumber <> Nothing Then
            pt.Y = m_PosHSerialNumber.Y + YPositionChange
            pt.X = m_PosHSerialNumber.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHSerialNumber, PrintFontSize.SmallFont16))
        End If


        If m_PosSerialNumber <> Nothing Then
            pt.Y = m_PosSerialNumber.Y + YPositionChange
            pt.X = m_PosSerialNumber.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, Check.SerialNumber))
        End If

        If m_PosHDateTransacted <> Nothing Then
            pt.Y = m_PosHDateTransacted.Y + YPositionChange
            pt.X = m_PosHDateTransacted.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHDateTransacted, PrintFontSize.SmallFont16))
        End If

        If m_PosHFirstDateToUse <> Nothing Then
            pt.Y = m_PosHFirstDateToUse.Y + YPositionChange
            pt.X = m_PosHFirstDateToUse.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHFirstDateToUse, PrintFontSize.SmallFont16))
        End If

        If m_PosHFirstDateToUse1 <> Nothing Then
            pt.Y = m_PosHFirstDateToUse1.Y + YPositionChange
            pt.X = m_PosHFirstDateToUse1.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHFirstDateToUse1, PrintFontSize.BoldFont))
        End If

        If m_PosFirstDateToUse <> Nothing Then
            pt.Y = m_PosFirstDateToUse.Y + YPositionChange
            pt.X = m_PosFirstDateToUse.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, Check.FDTU))
        End If

        If m_PosFirstDateToUse1 <> Nothing Then
            pt.Y = m_PosFirstDateToUse1.Y + YPositionChange
            pt.X = m_PosFirstDateToUse1.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, GetAbbreviatedDateString(Check.FDTU)))
        End If

        If m_PosFirstDateToUse2 <> Nothing Then
            pt.Y = m_PosFirstDateToUse2.Y + YPositionChange
            pt.X = m_PosFirstDateToUse2.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, GetAbbreviatedDateString(Check.FDTU), PrintFontSize.BoldFont))
        End If

        If m_PosHLastUseDate <> Nothing Then
            pt.Y = m_PosHLastUseDate.Y + YPositionChange
            pt.X = m_PosHLastUseDate.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHLastUseDate, PrintFontSize.SmallFont16))
        End If

        If m_PosHLastUseDate1 <> Nothing Then
            pt.Y = m_PosHLastUseDate1.Y + YPositionChange
            pt.X = m_PosHLastUseDate1.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHLastUseDate1, PrintFontSize.SmallFont16))
        End If

        If m_PosLastUseDate <> Nothing Then
            pt.Y = m_PosLastUseDate.Y + YPositionChange
            pt.X = m_PosLastUseDate.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, Check.LDTU))
        End If

        If m_PosLastUseDate1 <> Nothing Then
            pt.Y = m_PosLastUseDate1.Y + YPositionChange
            pt.X = m_PosLastUseDate1.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, GetAbbreviatedDateString(Check.LDTU)))
        End If

        If m_PosPrintedDate <> Nothing Then
            pt.Y = m_PosPrintedDate.Y + YPositionChange
            pt.X = m_PosPrintedDate.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, Check.PrintedDate))
        End If

        If m_PosHStampNote <> Nothing Then
            pt.Y = m_PosHStampNote.Y + YPositionChange
            pt.X = m_PosHStampNote.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHStampNote, PrintFontSize.SuperExtraThinFont))
        End If

        If m_PosHStampNote1 <> Nothing Then
            pt.Y = m_PosHStampNote1.Y + YPositionChange
            pt.X = m_PosHStampNote1.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHStampNote1, PrintFontSize.SmallFont16))
        End If

        If m_PosHPayExactly <> Nothing Then
            pt.Y = m_PosHPayExactly.Y + YPositionChange
            pt.X = m_PosHPayExactly.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHPayExactly))
        End If

        If m_PosPayExactAmount <> Nothing Then
            pt.Y = m_PosPayExactAmount.Y + YPositionChange
            pt.X = m_PosPayExactAmount.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, Check.PayExactAmount))
        End If

        If m_PosHPayExactlyDollarSign <> Nothing Then
            pt.Y = m_PosHPayExactlyDollarSign.Y + YPositionChange
            pt.X = m_PosHPayExactlyDollarSign.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHPayExactlyDollarSign))
        End If

        If m_PosHCorrectedAmount <> Nothing Then
            pt.Y = m_PosHCorrectedAmount.Y + YPositionChange
            pt.X = m_PosHCorrectedAmount.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHCorrectedAmount, PrintFontSize.SmallFont16))
        End If

        If m_PosHRedeemableNote1 <> Nothing Then
            pt.Y = m_PosHRedeemableNote1.Y + YPositionChange
            pt.X = m_PosHRedeemableNote1.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHRedeemableNote1, PrintFontSize.SmallFont16))
        End If

        If m_PosHRedeemableNote2 <> Nothing Then
            pt.Y = m_PosHRedeemableNote2.Y + YPositionChange
            pt.X = m_PosHRedeemableNote2.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHRedeemableNote2, PrintFontSize.SmallFont18))
        End If

        If m_PosHVoidIfnotDepositedNote1 <> Nothing Then
            pt.Y = m_PosHVoidIfnotDepositedNote1.Y + YPositionChange
            pt.X = m_PosHVoidIfnotDepositedNote1.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHVoidIfnotDepositedNote1, PrintFontSize.SmallFont18))
        End If

        If m_PosHVoidIfnotDepositedNote2 <> Nothing Then
            pt.Y = m_PosHVoidIfnotDepositedNote2.Y + YPositionChange
            pt.X = m_PosHVoidIfnotDepositedNote2.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHVoidIfnotDepositedNote2, PrintFontSize.SmallFont16))
        End If

        If m_PosHSignatureCross <> Nothing Then
            pt.Y = m_PosHSignatureCross.Y + YPositionChange
            pt.X = m_PosHSignatureCross.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHSignatureCross))
        End If

        If m_PosHSignatureNote <> Nothing Then
            pt.Y = m_PosHSignatureNote.Y + YPositionChange
            pt.X = m_PosHSignatureNote.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHSignatureNote, PrintFontSize.SuperExtraThinFont))
        End If

        If m_PosHSignatureNote1 <> Nothing Then
            pt.Y = m_PosHSignatureNote1.Y + YPositionChange
            pt.X = m_PosHSignatureNote1.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHSignatureNote1, PrintFontSize.SmallBoldFont))
        End If

        If m_PosCVVCheckItem1 <> Nothing Then
            pt.Y = m_PosCVVCheckItem1.Y + YPositionChange
            pt.X = m_PosCVVCheckItem1.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueCVVCheckItem1))
        End If

        If m_PosCVVCheckItem2 <> Nothing Then
            pt.Y = m_PosCVVCheckItem2.Y + YPositionChange
            pt.X = m_PosCVVCheckItem2.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueCVVCheckItem2))
        End If

        If m_posCVVCashValue <> Nothing Then
            pt.Y = m_posCVVCashValue.Y + YPositionChange
            pt.X = m_posCVVCashValue.X
            ' CVV cash value in bold; this path has no NotToExceedValue element.
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, Check.CashValue, PrintFontSize.BoldFont))
        End If

        If m_PosNOCashBackNote <> Nothing Then
            pt.Y = m_PosNOCashBackNote.Y + YPositionChange
            pt.X = m_PosNOCashBackNote.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueNOCashBackNote, PrintFontSize.SmallBoldFont))
        End If

        If m_PosCheckItemNote1 <> Nothing Then
            pt.Y = m_PosCheckItemNote1.Y + YPositionChange
            pt.X = m_PosCheckItemNote1.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueCheckItemNote1, PrintFontSize.SmallFont16))
        End If

        If m_PosCheckItemNote2 <> Nothing Then
            pt.Y = m_PosCheckItemNote2.Y + YPositionChange
            pt.X = m_PosCheckItemNote2.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueCheckItemNote2, PrintFontSize.SmallFont16))
        End If

        If m_PosCheckItemNote3 <> Nothing Then
            pt.Y = m_PosCheckItemNote3.Y + YPositionChange
            pt.X = m_PosCheckItemNote3.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueCheckItemNote3, PrintFontSize.SmallFont16))
        End If

        If m_PosRountingNumber1 <> Nothing Then
            pt.Y = m_PosRountingNumber1.Y + YPositionChange
            pt.X = m_PosRountingNumber1.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, Check.RountingNumber))
        End If

        If m_PosHPayToVendorInfo <> Nothing Then
            pt.Y = m_PosHPayToVendorInfo.Y + YPositionChange
            pt.X = m_PosHPayToVendorInfo.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHPayToVendorInfo))
        End If

        If m_PosHPaymentForFI <> Nothing Then
            pt.Y = m_PosHPaymentForFI.Y + YPositionChange
            pt.X = m_PosHPaymentForFI.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHPaymentForFI))
        End If

        If m_PosHVendorNumber <> Nothing Then
            pt.Y = m_PosHVendorNumber.Y + YPositionChange
            pt.X = m_PosHVendorNumber.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, m_ValueHVendorNumber))
        End If

        If m_PosVendorNumber <> Nothing Then
            pt.Y = m_PosVendorNumber.Y + YPositionChange
            pt.X = m_PosVendorNumber.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, Check.VendorNumber))
        End If

        If m_PosPayToVendorName <> Nothing Then
            pt.Y = m_PosPayToVendorName.Y + YPositionChange
            pt.X = m_PosPayToVendorName.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, Check.VendorName))
        End If

        If m_PosPayToVendorAddress1 <> Nothing Then
            pt.Y = m_PosPayToVendorAddress1.Y + YPositionChange
            pt.X = m_PosPayToVendorAddress1.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, Check.VendorAddress1))
        End If

        If m_PosPayToVendorAddress2 <> Nothing Then
            pt.Y = m_PosPayToVendorAddress2.Y + YPositionChange
            pt.X = m_PosPayToVendorAddress2.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, Check.VendorAddress2))
        End If

        If m_PosPaymentForFI <> Nothing Then
            pt.Y = m_PosPaymentForFI.Y + YPositionChange
            pt.X = m_PosPaymentForFI.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, Check.FoodInstrumenttoPayfor))
        End If


        ' Same wrapping rules and 300-character cut as PrintCheck; each row becomes a TextBlock
        ' from PrintCheckItemForFixedPage.
        Dim FreeFormCounter As Integer = 0
        '11:44 AM 3/15/2012   Here is the new free form text code
        If Not String.IsNullOrEmpty(Check.FreeFormText) Then
            Dim SpaceLengthBeforeBreak = 40 '   There are 2 spaces to sacrifice - double spaces break the print. 50 was an overflow, at 45 it printed wrong at times
            Dim SpaceLengthBeforeCutoff = 25 'Considered the number to be 25 because the check items area doesn't fit more than 80 character anyways
            Dim tempFreeForm As String = String.Empty
            Dim tempFreeFormToPrint As String
            If Check.FreeFormText.Length > 300 Then 'You can print only 380ish characters on a check, we removed 80 extra
                tempFreeFormToPrint = Check.FreeFormText.Substring(0, 300)
            Else
                tempFreeFormToPrint = Check.FreeFormText

            End If
            While tempFreeFormToPrint.Length > SpaceLengthBeforeBreak 'We check if the character count is over the number of characters a row is allowed to print

                Dim indexOfNewLine = tempFreeFormToPrint.IndexOf(Space(1))

                If indexOfNewLine = -1 Or indexOfNewLine > (SpaceLengthBeforeBreak) Then 'We already know we exceed the length limit, so why are we looking for another space
                    If tempFreeFormToPrint.Length > SpaceLengthBeforeBreak Then
                        indexOfNewLine = SpaceLengthBeforeBreak
                    Else
                        indexOfNewLine = tempFreeFormToPrint.Length - 1
                    End If
                End If


                tempFreeForm = tempFreeFormToPrint.Substring(0, indexOfNewLine + 1)
                tempFreeFormToPrint = tempFreeFormToPrint.Remove(0, indexOfNewLine + 1)
                If Not String.IsNullOrEmpty(tempFreeForm) Then
                    ' The function overload returns the element, so this caller adds it to the
                    ' page.
                    fixedPage.Children.Add(PrintCheckItemForFixedPage(CheckNum, FreeFormCounter, tempFreeForm))
                    FreeFormCounter += 1
                End If

            End While
            If tempFreeFormToPrint.Length <= SpaceLengthBeforeBreak Then
                If Not String.IsNullOrEmpty(tempFreeFormToPrint) Then
                    fixedPage.Children.Add(PrintCheckItemForFixedPage(CheckNum, FreeFormCounter, tempFreeFormToPrint))
                End If
            End If
        End If
        '1:06 PM 3/15/2012   I am nesting the ItemCounter underneath the last 'INSIDE' if statement so it won't iterate if there are no Items on check
        If Not Check.ItemsOnCheck Is Nothing Then
            Dim ItemCounter As Integer = 0

            For Each CheckItemObject In Check.ItemsOnCheck
                'CheckItemObject gets casted 'as CheckDocument.CheckItem'(modulename.classname)
                Dim Item = DirectCast(CheckItemObject, CheckItem)
                ' The Sub overload adds its three TextBlocks to the page itself; SmallFont16
                ' selects the smaller row step.
                PrintCheckItemForFixedPage(CheckNum, ItemCounter, Item.Quantity, Item.UOM, Item.Description, fixedPage, PrintFontSize.SmallFont16)
                ItemCounter += 1
            Next

            ' Only the dash row follows the items here. It takes the row right after the last
            ' item, in SmallFont for 8 or fewer items and SmallFont16 otherwise.
            If Check.ItemsOnCheck.Count > 0 Then
                If Check.ItemsOnCheck.Count <= 8 Then
                    PrintCheckItemForFixedPage(CheckNum, ItemCounter, "", "", "-------------------------", fixedPage, PrintFontSize.SmallFont)

                Else
                    PrintCheckItemForFixedPage(CheckNum, ItemCounter, "", "", "-------------------------", fixedPage, PrintFontSize.SmallFont16)
                End If
            End If

        End If

        ' The MICR lines are plain letters and digits rendered in the MICR font family, with the
        ' letters "c" and "a" placed around the segments.
        If m_PrintMicr Then
            Dim microne As New System.Text.StringBuilder

            microne.Append("c")
            microne.Append(Check.AccountNumber)

            If m_IncludeCheckDigit Then
                ' Check digit is 9 minus the account number mod 9. For 123456, 123456 mod 9 = 3,
                ' so "6" is appended; a multiple of 9 gets "9". Convert.ToDecimal throws
                ' FormatException on non-numeric text.
                Dim ch As Decimal = 9 - (Convert.ToDecimal(Check.AccountNumber) Mod 9)
                microne.Append(Convert.ToString(ch))
            End If

            microne.Append("c")

            pt.Y = m_PosAccountNumber.Y + YPositionChange

            pt.X = m_PosAccountNumber.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, microne.ToString, PrintFontSize.MicrFont))

            microne = New System.Text.StringBuilder
            ' The routing segment is wrapped in "a" on both sides and placed at
            ' m_PosRountingNumber.
            microne.Append("a")
            microne.Append(Check.RountingNumber)
            microne.Append("a")
            pt.Y = m_PosRountingNumber.Y + YPositionChange
            pt.X = m_PosRountingNumber.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, microne.ToString, PrintFontSize.MicrFont))

            microne = New System.Text.StringBuilder
            ' The serial segment is followed by "c" and placed at m_PosMicrSerialNumber with no
            ' right-alignment, unlike the PCL path.
            microne.Append(Check.SerialNumber)
            microne.Append("c")
            pt.Y = m_PosMicrSerialNumber.Y + YPositionChange
            pt.X = m_PosMicrSerialNumber.X
            fixedPage.Children.Add(GetPrintCheckTextControl(pt, microne.ToString, PrintFontSize.MicrFont))
        End If


    End Sub

    ''' <summary>
    ''' Creates a TextBlock holding value, styles it from printFontSize, and pins it with
    ''' FixedPage.SetLeft/SetTop. Those coordinates are WPF device-independent units of 1/96 inch.
    ''' </summary>
    Private Function GetPrintCheckTextControl(position As System.Drawing.Point, value As String, Optional printFontSize As PrintFontSize = PrintFontSize.NormalFont) As System.Windows.FrameworkElement
        Dim tb As System.Windows.Controls.TextBlock = New System.Windows.Controls.TextBlock
        tb.Text = value
        ' Each size sets family, weight, stretch and point size. The three Small* normal-weight
        ' sizes share size 10 and differ only in stretch.
        Select Case printFontSize
            Case PrintFontSize.NormalFont
                tb.FontFamily = m_courierFont
                tb.FontWeight = System.Windows.FontWeights.Black
                tb.FontStretch = System.Windows.FontStretches.Normal
                tb.FontSize = 12

            Case PrintFontSize.BoldFont
                tb.FontFamily = m_courierFont
                tb.FontWeight = System.Windows.FontWeights.Bold
                tb.FontStretch = System.Windows.FontStretches.Normal
                tb.FontSize = 12

            Case PrintFontSize.SmallFont
                tb.FontFamily = m_courierFont
                tb.FontWeight = System.Windows.FontWeights.Normal
                tb.FontStretch = System.Windows.FontStretches.SemiCondensed
                tb.FontSize = 10

            Case PrintFontSize.SmallFont16
                tb.FontFamily = m_courierFont
                tb.FontWeight = System.Windows.FontWeights.Normal
                tb.FontStretch = System.Windows.FontStretches.Condensed
                tb.FontSize = 10

            Case PrintFontSize.SmallFont18
                tb.FontFamily = m_courierFont
                tb.FontWeight = System.Windows.FontWeights.Normal
                tb.FontStretch = System.Windows.FontStretches.ExtraCondensed
                tb.FontSize = 10

            Case PrintFontSize.ExtraThinFont
                tb.FontFamily = m_courierFont
                tb.FontWeight = System.Windows.FontWeights.Thin
                tb.FontStretch = System.Windows.FontStretches.UltraCondensed
                tb.FontSize = 8

            Case PrintFontSize.SmallBoldFont
                tb.FontFamily = m_courierFont
                tb.FontWeight = System.Windows.FontWeights.Bold
                tb.FontStretch = System.Windows.FontStretches.SemiCondensed
                tb.FontSize = 10

            Case PrintFontSize.SuperExtraThinFont
                tb.FontFamily = m_courierFont
                tb.FontWeight = System.Windows.FontWeights.Thin
                tb.FontStretch = System.Windows.FontStretches.UltraCondensed
                tb.FontSize = 7

            ' MicrFont uses the MICR family at size 14 and is used only for the three MICR
            ' segments.
            Case PrintFontSize.MicrFont
                tb.FontFamily = m_micrFont
                tb.FontWeight = System.Windows.FontWeights.Black
                tb.FontStretch = System.Windows.FontStretches.Normal
                tb.FontSize = 14
            Case Else
                tb.FontFamily = New System.Windows.Media.FontFamily(ChrW(27) & "Courier New")
                tb.FontWeight = System.Windows.FontWeights.SemiBold
                tb.FontSize = 8
        End Select ' printFontSize

        ' Attached properties tell the FixedPage where to place the element; they take effect once
        ' the element is added to Children.
        System.Windows.Documents.FixedPage.SetLeft(tb, position.X)
        System.Windows.Documents.FixedPage.SetTop(tb, position.Y)

        Return tb


    End Function

    ''' <summary>
    ''' Returns the free-form row element instead of adding it, so the caller decides which page
    ''' receives it.
    ''' </summary>
    Private Function PrintCheckItemForFixedPage(CheckOnPage As Integer, ItemOnCheck As Integer, freeFormText As String) As System.Windows.FrameworkElement

        Dim pt As New System.Drawing.Point
        Dim YPositionChange As Integer
        YPositionChange = (CheckOnPage * m_CheckHeight + (ItemOnCheck * m_PosCheckItemOffset.Y))

        pt.Y = m_PosCheckItemFreeForm.Y + YPositionChange
        pt.X = m_PosCheckItemFreeForm.X

        Return GetPrintCheckTextControl(pt, freeFormText)
    End Function

    ''' <summary>
    ''' Adds quantity, UOM and description TextBlocks for one item row. The row step comes from the
    ''' font, as in PrintCheckItem.
    ''' </summary>
    Private Sub PrintCheckItemForFixedPage(CheckOnPage As Integer, ItemOnCheck As Integer, Qty As String, UOM As String, Description As String, ByRef fPage As FixedPage, Optional printFontSize As PrintFontSize = PrintFontSize.NormalFont)
        Dim pt As New System.Drawing.Point
        Dim YPositionChange As Integer
        Select Case printFontSize
            Case PrintFontSize.SmallFont16
                YPositionChange = (CheckOnPage * m_CheckHeight + (ItemOnCheck * m_PosCheckItemSmallerOffset.Y))
            Case Else
                YPositionChange = (CheckOnPage * m_CheckHeight + (ItemOnCheck * m_PosCheckItemOffset.Y))
        End Select

        pt.Y = m_PosCheckItemFirstQty.Y + YPositionChange
        ' Unlike PrintCheckItem, the quantity X does not move for values longer than two
        ' characters.
        pt.X = m_PosCheckItemFirstQty.X
        fPage.Children.Add(GetPrintCheckTextControl(pt, Qty, printFontSize))

        pt.Y = m_PosCheckItemFirstUOM.Y + YPositionChange
        pt.X = m_PosCheckItemFirstUOM.X
        fPage.Children.Add(GetPrintCheckTextControl(pt, UOM, printFontSize))

        pt.Y = m_PosCheckItemFirstDescription.Y + YPositionChange
        pt.X = m_PosCheckItemFirstDescription.X
        fPage.Children.Add(GetPrintCheckTextControl(pt, Description, printFontSize))

    End Sub

    ''' <summary>
    ''' Marks a slot void in the WPF output with seven rows of repeated VOID text, starting at
    ''' m_PosCheckItemVoidText and stepping by the regular item offset.
    ''' </summary>
    Private Sub PrintVoidCheckOnFixedPage(CheckNum As Integer, ByRef fPage As FixedPage)

        Dim YPositionChange As Integer = (CheckNum * m_CheckHeight)

        Dim pt As New System.Drawing.Point
        ' Loop bounds 0 To 6 give seven rows. With an offset of 60 the rows sit 0 to 360 below the
        ' VOID start point.
        For CheckItemCount As Integer = 0 To 6
            pt.Y = m_PosCheckItemVoidText.Y + YPositionChange + (CheckItemCount * m_PosCheckItemOffset.Y)
            pt.X = m_PosCheckItemVoidText.X
            fPage.Children.Add(GetPrintCheckTextControl(pt, "VOID VOID VOID VOID VOID VOID VOID VOID VOID VOID ", PrintFontSize.NormalFont))
        Next

    End Sub

    ''' <summary>
    ''' Builds a FixedDocument with one PageContent wrapping one FixedPage, filling slots in list
    ''' order and padding the last set of slots with void markers.
    ''' </summary>
    Public Function PrintChecksUsingFixedDocument() As System.Windows.Documents.FixedDocument
        Dim fixedDocument As FixedDocument = New FixedDocument()
        Dim pageContent As PageContent = New PageContent()
        Dim fixedPage As FixedPage = New FixedPage

        Dim checkOnPage As Integer = 0
        Dim items As Integer = 0

        ' This assignment persists on the instance, so a PrintChecks call made afterwards also
        ' uses 350 as the slot height.
        m_CheckHeight = 350 'For now this height seems correct. Will change after some research on font metric
        m_CheckCount = 0
        For i = 0 To m_Checks.Count - 1

            Dim cCheck As Check

            ' Reads a boxed Check by m_CheckCount, the same way PrintChecks does.
            cCheck = CType(m_Checks.Item(m_CheckCount), Check)

            If cCheck.IsVoided Then
                PrintVoidCheckOnFixedPage(checkOnPage, fixedPage)
            Else
                PrintCheckOnFixedPage(checkOnPage, cCheck, fixedPage)
            End If

            ' The slot index wraps to 0 after the last slot, matching the PCL loop but without a
            ' form feed.
            If checkOnPage = m_ChecksPerPage - 1 Then

                checkOnPage = 0
            Else
                checkOnPage += 1

            End If
            m_CheckCount += 1
        Next i

        ' Fills the remaining slots with void markers when the last set is partly used, as in the
        ' PCL path.
        If checkOnPage <> 0 And checkOnPage <= m_ChecksPerPage - 1 Then
            While checkOnPage <= m_ChecksPerPage - 1
                PrintVoidCheckOnFixedPage(checkOnPage, fixedPage)
                checkOnPage += 1
            End While
        End If

        ' PageContent accepts its FixedPage through the IAddChild interface, and the page is
        ' attached only after all checks are placed on it.
        DirectCast(pageContent, IAddChild).AddChild(fixedPage)
        fixedDocument.Pages.Add(pageContent)
        Return fixedDocument

    End Function

    ''' <summary>
    ''' Value type holding the text printed for one check. All fields are strings except IsVoided
    ''' and ItemsOnCheck, so amounts and dates arrive preformatted.
    ''' </summary>
    Public Structure Check
        Public Property StateHeading As String
        Public Property ParticipantId As String
        Public Property ParentGuardian1Name As String
        Public Property FoodInstrumentType As String
        Public Property IssuedDate As String
        Public Property LastDepositDate As String
        Public Property ObligationAmount As String
        Public Property FDTU As String
        Public Property LDTU As String
        Public Property PrintedDate As String
        ''' <summary>
        ''' Holds boxed CheckItem values. When it is Nothing, item rows are skipped; when it is
        ''' empty, no item rows, END OF LIST line or dash line are printed.
        ''' </summary>
        Public Property ItemsOnCheck As ArrayList
        Public Property RountingNumber As String
        Public Property AccountNumber As String
        Public Property SerialNumber As String
        Public Property IsVoided As Boolean
        Public Property ClinicId As String
        Public Property ClinicName As String
        Public Property AgencyName As String
        Public Property AgencyId As String
        Public Property ProgramSite As String
        Public Property ObligationAmountInWords As String
        Public Property CashValue As String
        Public Property FINumberList As String
        Public Property VendorName As String
        Public Property VendorAddress1 As String
        Public Property VendorAddress2 As String
        Public Property VendorNumber As String
        Public Property FoodInstrumenttoPayfor As String
        Public Property FreeFormText As String
        Public Property PayExactAmount As String

        ''' <summary>
        ''' Returns a new Check built property by property, so a property added to the structure
        ''' must be added here to be carried into the copy.
        ''' </summary>
        Public Function Copy() As Check
            Copy = New CheckDocument.Check
            With Copy
                .StateHeading = Me.StateHeading
                .ParticipantId = Me.ParticipantId
                .ParentGuardian1Name = Me.ParentGuardian1Name
                .FoodInstrumentType = Me.FoodInstrumentType
                .IssuedDate = Me.IssuedDate
                .LastDepositDate = Me.LastDepositDate
                .ObligationAmount = Me.ObligationAmount
                .FDTU = Me.FDTU
                .LDTU = Me.LDTU
                .PrintedDate = Me.PrintedDate
                .RountingNumber = Me.RountingNumber
                .AccountNumber = Me.AccountNumber
                .SerialNumber = Me.SerialNumber
                .IsVoided = Me.IsVoided
                .ClinicId = Me.ClinicId
                .ClinicName = Me.ClinicName
                .AgencyName = Me.AgencyName
                .AgencyId = Me.AgencyId
                .ProgramSite = Me.ProgramSite
                .ObligationAmountInWords = Me.ObligationAmountInWords
                .CashValue = Me.CashValue
                .FINumberList = Me.FINumberList
                .VendorName = Me.VendorName
                .VendorAddress1 = Me.VendorAddress1
                .VendorAddress2 = Me.VendorAddress2
                .VendorNumber = Me.VendorNumber
                .FoodInstrumenttoPayfor = Me.FoodInstrumenttoPayfor
                .FreeFormText = Me.FreeFormText
                .PayExactAmount = Me.PayExactAmount
            End With
        End Function

    End Structure

    ''' <summary>
    ''' One item row. All three parts are text; Quantity should not be Nothing, because
    ''' PrintCheckItem trims it.
    ''' </summary>
    Public Structure CheckItem

        Public Property Quantity As String

        Public Property UOM As String

        Public Property Description As String

    End Structure
End Class
