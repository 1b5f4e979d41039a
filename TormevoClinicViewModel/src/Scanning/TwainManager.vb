Imports System.Runtime.InteropServices
Imports Tormevo.Model

Namespace Scanning

    ''' <summary>
    ''' Provides control over file scanning applications that use a 
    ''' TWAIN compliant driver.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class TwainManager
        Implements IDisposable

        ''' <summary>
        ''' The image passed back by the scanner if not a TIF file
        ''' </summary>
        ''' <param name="Value">The DIB image behind the pointer</param>
        ''' <remarks></remarks>
        Public Delegate Sub ImageScannedEventHandler(ByVal Value() As Byte)

        ''' <summary>
        ''' Asks the subscribers whether or not scanning should continue
        ''' </summary>
        ''' <param name="Value">Set to True to continue scanning.</param>
        ''' <remarks></remarks>
        Public Delegate Sub ContinueScanningEventHandler(ByRef Value As Boolean)

        ''' <summary>
        ''' A section of application keys used for legacy compatibility with EZTwain3 and EZTwain4 documentation
        ''' </summary>
        ''' <remarks></remarks>
        Public Class EzTwainApplicationKeys
            Public Const Twain3App As String = "YOUR-EZTWAIN3-LICENSEE"
            Public Const Twain4App As String = "YOUR-EZTWAIN4-LICENSEE"
            Public Const Twain3Key As Integer = 0
            Public Const Twain4Key As Integer = 0
        End Class

        ''' <summary>
        ''' A section of all the return values from the TwainResults routine in eztwain
        ''' </summary>
        ''' <remarks></remarks>
        Public Enum TwainResult
            ''' <summary>
            ''' Success is -1 and Failure is 0, matching how Visual Basic converts True and False to
            ''' Integer.
            ''' </summary>
            Success = -1
            Failure = 0
            NoPagesFound = 1
            NoPagesScanned = 2
            DeviceOffline = 3
            DeviceOutOfMemory = 4
            ExceptionOccured = 5
        End Enum

        ''' <summary>
        ''' A section of pixel type constants that define an image format
        ''' </summary>
        ''' <remarks></remarks>
        Public Enum TwainPixelType
            BlackWhite = 0
            Grayscale = 1
            RGB = 2
            Palette = 3
            CMY = 4
            CMYK = 5
        End Enum

        ''' <summary>
        ''' A section of pixel unit of measurement definitions
        ''' </summary>
        ''' <remarks></remarks>
        Public Enum TwainUnits
            Inches = 0
            Centimeters = 1
            Picas = 2
            Points = 3
            Twips = 4
            Pixels = 5
        End Enum

        ''' <summary>
        ''' A section of all the constants for operating the scanning device drivers and IPC process
        ''' </summary>
        ''' <remarks></remarks>
        Private Enum TwainMessage
            MSG_GETCURRENT = &H2
            MSG_GETDEFAULT = &H3
            MSG_GETFIRST = &H4
            MSG_GETNEXT = &H5
            MSG_OPENDSM = &H301
            MSG_CLOSEDSM = &H302
            MSG_OPENDS = &H401
        End Enum

        ''' <summary>
        ''' A section of all the constants for defining file format serializations such as TIF, PDF, etc
        ''' </summary>
        ''' <remarks></remarks>
        Public Enum TwainFileFormat
            TIFF = 0
            BMP = 2
            JFIF = 4
            PNG = 7
            PDFA = 15
            DCX = 97
            GIF = 98
            PDF = 99
        End Enum

        ''' <summary>
        ''' A section of all the constants for defining the compression algorithms 
        ''' for serializing files into TIF, PDF, etc
        ''' </summary>
        ''' <remarks></remarks>
        Public Enum TwainCompression
            None = 1
            CCITTRLE = 2
            CCITTFAX3 = 3
            CCITTFAX4 = 4
            LZW = 5
            JPEG = 7
            PACKBITS = &H8005
        End Enum

        ''' <summary>
        ''' This is the internal Microsoft paper size enumeration  pertaining to the 
        ''' twain compliant Microsoft Office Document scanner driver
        ''' </summary>
        ''' <remarks></remarks>
        Public Enum TwainPaperSize
            None = 0
            Letter = 3
        End Enum

        ''' <summary>
        ''' This is the iternal Microsoft page cropping enumeration pertaining to the 
        ''' twain compliant Microsoft Office Document scanner driver
        ''' </summary>
        ''' <remarks></remarks>
        Public Enum TwainCroppingMode
            None
            ViaSoftware
            ViaScanner
            ViaScannerOrSoftware
        End Enum

        ''' <summary>
        ''' This is the internal Microsoft page deskew enumeration pertaining to the 
        ''' twain compliant Microsoft Office Document scanner driver
        ''' </summary>
        ''' <remarks></remarks>
        Public Enum TwainDeskewMode
            None
            ViaSoftware
        End Enum

        Public Enum TwainDuplexMode
            None
            SinglePass
            DoublePass
        End Enum

        ''' <summary>
        ''' This is the internal Microsoft page contrast enumeration pertaining to the 
        ''' twain compliant Microsoft Office Document scanner driver
        ''' </summary>
        ''' <remarks></remarks>
        Public Enum TwainContrastMode
            None
            ViaSoftware
        End Enum

        ''' <summary>
        ''' The purpose of this class is to represent a recognized Twain Source
        ''' </summary>
        ''' <remarks></remarks>
        Public Class TwainSource

            Public DeviceId As String
            Public MajorVersionNumber As Integer
            Public MinorVersionNumber As Integer
            Public Language As Integer
            Public Country As Integer
            Public Info As String
            Public ProtocolMajorVersionNumber As Integer
            Public ProtocolMinorVersionNumber As Integer
            Public SupportedGroups As Integer
            Public Manufacturer As String
            Public ProductFamily As String
            Private mProductName As String
            Public Property ProductName As String
                Get
                    Return Me.mProductName
                End Get
                Set(ByVal value As String)
                    Me.mProductName = value
                End Set
            End Property

            Private mIs32Bit As Boolean
            ''' <summary>
            ''' This determines the operating system architecture
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Property Is32Bit As Boolean
                Get
                    Return Me.mIs32Bit
                End Get
                Set(ByVal value As Boolean)
                    Me.mIs32Bit = value
                End Set
            End Property

            Private mIs64Bit As Boolean
            ''' <summary>
            ''' This determines the operating system architecture
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Property Is64Bit As Boolean
                Get
                    Return Me.mIs64Bit
                End Get
                Set(ByVal value As Boolean)
                    Me.mIs64Bit = value
                End Set
            End Property

        End Class

        ''' <summary>
        ''' A section of all Constants used to control the scanning device states
        ''' </summary>
        ''' <remarks></remarks>
        Public Enum TwainDeviceState
            ''' <summary>
            ''' None is 0 and is not a real device state. SetDeviceState walks to ManagerNotLoaded
            ''' (1) instead, then uses the original None target to close the IPC process.
            ''' GetDeviceState and State also return None when no state can be read.
            ''' </summary>
            [None]
            ''' <summary>
            ''' MaxStateIterations has the same value, 7, as Scanning, so a Select Case on
            ''' MaxStateIterations also matches the Scanning state. SetDeviceState relies on this to
            ''' step down out of an active transfer.
            ''' </summary>
            MaxStateIterations = 7
            ManagerNotLoaded = 1
            ManagerLoaded
            ManagerOpen
            SourceOpen
            SourceEnabled
            ReadyToScan
            Scanning
        End Enum

        ''' <summary>
        ''' A section of all Constants used to control the functional abilities of a device
        ''' </summary>
        ''' <remarks></remarks>
        Public Enum TwainDeviceAbility
            [None] = 0
            DuplexEnabled = &H1013
            DuplexMode = &H1012
            FeederEnabled = &H1002
            ''' <summary>
            ''' FeederLoaded has no explicit value, so it takes the one after FeederEnabled,
            ''' &amp;H1003.
            ''' </summary>
            FeederLoaded
            FeederIsAutomatic = &H1007
            PaperDetectable = &H100D
            Indicators = &H100B
            UIControllable = &H100E
            AutoBright = &H1100
            LightPath = &H111E
        End Enum

        ''' <summary>
        ''' A section of all Constants used to communicate with the scanning device drivers
        ''' </summary>
        ''' <remarks></remarks>
        Public Enum TwainDataGroup As Integer
            DG_CONTROL = &H1
            DG_IMAGE = &H2
        End Enum

        ''' <summary>
        ''' A section of all Constatnts used to communicate with the scanning device drivers
        ''' </summary>
        ''' <remarks></remarks>
        Public Enum TwainDataItem As Integer
            DAT_IDENTITY = &H3
            DAT_PARENT = &H4
        End Enum

        ''' <summary>
        ''' A storage structure recognized by the TWAIN32 specification.
        ''' </summary>
        ''' <remarks></remarks>
        <StructLayout(LayoutKind.Sequential, Pack:=2), CLSCompliant(False)> _
        Private Structure TW_VERSION
            Dim MajorNum As UInt16
            Dim MinorNum As UInt16
            Dim Language As UInt16
            Dim Country As UInt16
            <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=34)> _
            Dim Info As String
        End Structure

        ''' <summary>
        ''' A storage structure recognized by the TWAIN32 specification.
        ''' </summary>
        ''' <remarks></remarks>
        <StructLayout(LayoutKind.Sequential, Pack:=2), CLSCompliant(False)> _
        Private Structure TW_IDENTITY
            ''' <summary>
            ''' With Pack 2 and the default ANSI string marshalling, each 34-character field takes
            ''' 34 bytes. TW_VERSION totals 8 + 34 = 42 bytes, and this structure 4 + 42 + 2 + 2 + 4
            ''' + 3 × 34 = 156 bytes, the buffer size GetTwainSource allocates.
            ''' </summary>
            Dim Id As UInt32
            Dim Version As TW_VERSION
            Dim ProtocolMajor As UInt16
            Dim ProtocolMinor As UInt16
            Dim SupportedGroups As UInt32
            <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=34)> _
            Dim Manufacturer As String
            <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=34)> _
            Dim ProductFamily As String
            <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=34)> _
            Dim ProductName As String
        End Structure

        ''' <summary>
        ''' Defines messages sent back from the scanning API when an image is transfered to the scanning application
        ''' </summary>
        ''' <remarks></remarks>
        Public Class Messages
            Public Const EZTwainIPCNotSupported As String = "Document scanning is unavailable. The installation does not include the EZTWAINIPC scanning library."
            Public Const EZTwainNotSupported As String = "Document scanning is unavailable. The installation does not include the EZTWAIN4 scanning library."
            Public Const JPEGNotSupported As String = "Document scanning is unavailable. The installation does not include the EZT4JPEG scanning library."
            Public Const TiffNotSupported As String = "Document scanning is unavailable. The installation does not include the EZT4TIFF scanning library."
            Public Const TimeoutMessage As String = "The imaging device failed.  Power it off and back on before attempting the scan again.  If the problem persists, please contact the Help Desk."
            Public Const DriverNotFound As String = "Document scanning is unavailable. The installation does not include an EZTWAIN compatible device driver."
            Public Const DetectedDeviceNotSupported As String = "Document scanning is not supported by the detected imaging device."
            Public Const SelectedDeviceNotSupported As String = "Document scanning is not supported by the selected imaging device."
            Public Const DeviceIsOffline As String = "Unable to connect to imaging device."
            Public Const LoadTray As String = "Place the first page of the document face down on the scanner glass, as indicated by the reference marks, and click OK to continue."
            Public Const LoadFeeder As String = "Place the page(s) of the document in the automatic document feeder, as indicated by the reference marks, and click OK to continue."
            Public Const LoadTrayAgain As String = "To continue the scanning process, place the next page of the document face down on the scanner glass, as indicated by the reference marks, and click OK. To end the scanning process, click Cancel."
            Public Const NoPagesScanned As String = "The scan process did not return data."
            Public Const NoImagingDevice As String = "No imaging device was selected, document scan will be cancelled."
        End Class

        ''' <summary>
        ''' The name of TWAIN devices that only have a feeder
        ''' </summary>
        ''' <remarks></remarks>
        Private Shared HasFeederOnly() As String = {"TW-Brother ADS-2000"}

        ''' <summary>
        ''' The name of TWAIN devices that only have a scan tray
        ''' </summary>
        ''' <remarks></remarks>
        Private Shared HasScanTrayOnly() As String = {}

        ''' <summary>
        ''' Indicates whether or not the twain license was loaded
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property LicenseLoaded As Boolean

        ''' <summary>
        ''' Gets/Sets the current twain IPC interface, maintained between use by the twain manager
        ''' Because each twain device provides a separate twain command line interface, so each
        ''' device should be represented by an independent twain manager object.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Process As TwainInterProcessCommunicator

        ''' <summary>
        ''' Gets/Sets the source name for a particular scanning device
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ImagingSource As String

        ''' <summary>
        ''' Gets/Sets a value indicating whether or not to exclude cameras from twain sources
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ExcludeCameras As Boolean

        ''' <summary>
        ''' Gets/Sets a value indicating whether or not to exclude WIA sources
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ExcludeWIAs As Boolean

        ''' <summary>
        ''' Indicates whether or not the scanning device selected can scan from a tray
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property CanScanFromTray As Boolean

        ''' <summary>
        ''' Indicates whether or not the scanning device selected can scan from a feeder
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property CanScanFromFeeder As Boolean

        ''' <summary>
        ''' If CanScanFromFeeder and CanScanFromTray are both True, 
        ''' we always default to scanning from the feeder
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ScanFromFeederSelected As Boolean

        ''' <summary>
        ''' Gets the last exception message associated with the twain manager
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property LastExceptionMessage As String

        ''' <summary>
        ''' Indicates whether or not the scanning device selected can scan duplex
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property CanScanDuplex As Boolean

        ''' <summary>
        ''' Indicates whether or not the scanning device should scan duplex
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ScanDuplexSelected As Boolean

        ''' <summary>
        ''' The continue scanning event, if set to True acquisitions will continue, otherwise not
        ''' </summary>
        ''' <remarks></remarks>
        Public Event ContinueScanning As ContinueScanningEventHandler

        ''' <summary>
        ''' The image scanned event, returns a byte array of data acquired from the last image scan.
        ''' </summary>
        ''' <remarks></remarks>
        Public Event ImageScanned As ImageScannedEventHandler

        ''' <summary>
        ''' Creates a twain manager bound to the IPC executable and loads the twain license
        ''' </summary>
        ''' <param name="ExecutablePath">The path of the twain IPC executable</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function CreateLicensedCopy(ByVal ExecutablePath As String) As TwainManager

            ' Process must be assigned before the license call, because UniversalLicense returns
            ' False when there is no process.
            Dim Manager As New TwainManager
            Manager.Process = New TwainInterProcessCommunicator(ExecutablePath, Nothing)
            Manager.LicenseLoaded = Manager.UniversalLicense(EzTwainApplicationKeys.Twain4App, EzTwainApplicationKeys.Twain4Key)
            Return Manager

        End Function

        ''' <summary>
        ''' Determines if the device can scan from a tray.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function DetectedScanTray() As Boolean

            ' Exceptions from the driver calls are not caught here; they reach the caller.
            Try

                ' All cameras and tray-only devices scan from the tray
                If Me.IsCamera(Me.ImagingSource) OrElse Tormevo.Clinic.ViewModel.Scanning.TwainManager.HasScanTrayOnly.Contains(ImagingSource) Then
                    ' Cameras and tray-only names are checked before the feeder-only list, so a
                    ' name on both lists counts as having a tray. As HasScanTrayOnly stands, only
                    ' the camera test can match here.
                    Return True
                End If

                ' Feeder-only devices have no tray
                If Tormevo.Clinic.ViewModel.Scanning.TwainManager.HasFeederOnly.Contains(ImagingSource) Then
                    Return False
                End If

                ' If there is a feeder, the tray is available when the feeder can be deselected
                If Me.CanScanFromFeeder Then
                    ' This call selects the tray on the driver as a side effect, and its result is
                    ' taken as tray availability. CanScanFromFeeder must already be set before
                    ' this runs.
                    Return Me.SelectFeeder(False)
                End If

                ' Devices without a feeder scan from the tray
                Return True

            Finally

            End Try

        End Function

        ''' <summary>
        ''' Determines if the user can use an automatic document feeder during the scan process.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function DetectedFeeder() As Boolean

            ' Cameras and the two name lists are checked before the driver is asked. The name
            ' lists match ImagingSource exactly and case-sensitively, while the camera test
            ' ignores case.
            Try

                ' All cameras cannot scan from a feeder, so it is invalid here; always return
                ' the default value.
                If Me.IsCamera(Me.ImagingSource) Then
                    Return False
                End If

                ' Devices known to have a paper feeder only
                If Tormevo.Clinic.ViewModel.Scanning.TwainManager.HasFeederOnly.Contains(ImagingSource) Then
                    Return True
                End If
                If Tormevo.Clinic.ViewModel.Scanning.TwainManager.HasScanTrayOnly.Contains(ImagingSource) Then
                    Return False
                End If

                ' If the driver supports a feeder
                If Me.DeviceSupports(TwainDeviceAbility.FeederEnabled) Then

                    ' And the feeder can be enabled
                    If Me.SetDeviceBoolean(TwainDeviceAbility.FeederEnabled, True) Then

                        ' And the feeder loaded flag cannot be cleared
                        If Not Me.SetDeviceBoolean(TwainDeviceAbility.FeederLoaded, False) Then

                            ' Then there is a feeder
                            Return True

                        End If

                    End If

                End If

            Catch Ex As Exception

                ' Something went wrong along the way
                Me.ResetDeviceBoolean(TwainDeviceAbility.FeederEnabled)
                ' On an exception both feeder capabilities are reset to their driver defaults,
                ' then False is returned.
                Me.ResetDeviceBoolean(TwainDeviceAbility.FeederLoaded)

            End Try

            ' The feeder counts as present only when enabling it succeeds and the attempt to clear
            ' FeederLoaded is refused. Any other outcome gives False, and capabilities set along
            ' the way keep their new values.
            Return False

        End Function

#Region " Device Procedures "

        ''' <summary>
        ''' Called to abort all pending xfers during shutdown or when the source disables the device, this causes
        ''' the scanned device state to become state 4.
        ''' </summary>
        ''' <remarks></remarks>
        Private Function AbortAllPendingXfers() As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.AbortAllPendingXfers()
            End If
            Return False

        End Function

        ''' <summary>
        ''' Called to acquire images acquired to a temporary object in memory
        ''' </summary>
        ''' <remarks></remarks>
        Private Function Acquire() As Integer

            If Me.Process IsNot Nothing Then
                Return Me.Process.Acquire()
            End If
            ' Without a process this returns 0, which both scan loops treat as no page acquired.
            Return Nothing

        End Function

        ''' <summary>
        ''' If the current source device state is less than 5 it moves to state 4, if it is
        ''' state 5 it moves to state 4, if it is greater than 5, it is considered a fatal error.
        ''' </summary>
        ''' <remarks></remarks>
        Private Function CloseSource() As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.CloseSource()
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' If the current source manager device state is less than 4, it moves to state 3, 
        ''' if it is less than 3, it moves to state 2, and if it is less than 2,
        ''' it moves to state 1.
        ''' </summary>
        ''' <remarks></remarks>
        Private Function CloseSourceManager() As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.CloseSourceManager()
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Checks the capabilities of the driver for the ability argument passed in,
        ''' relatively unreliable for communicating desired values to the device driver,
        ''' but reasonably accurate for determining device abilities.
        ''' </summary>
        ''' <param name="ability">The ability to check for</param>
        ''' <returns></returns>
        ''' <remarks>
        ''' Typical query capabilities are:
        ''' CAP_AUTOFEED = $1005
        ''' ICAP_AUTOMATICSENSEMEDIUM = $1119 
        ''' ICAP_FEEDERENABLED = $1002
        ''' ICAP_FEEDERLOADED = $1003
        '''</remarks>
        Private Function DeviceSupports(ByVal ability As TwainDeviceAbility) As Boolean

            Return Me.IsCapAvailable(ability)

        End Function

        ''' <summary>
        ''' Frees a device independent bitmap
        ''' </summary>
        ''' <param name="hDIB">A constant intermediate used to identify device independent bitmaps.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function DIB_Free(ByVal hDIB As Integer) As Boolean

            If Me.Process IsNot Nothing Then
                ' The integer result from the process becomes a Boolean; any nonzero value counts
                ' as success.
                Return Me.Process.DIB_Free(hDIB) <> 0
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Serializes a device independent bitmap into the desired format
        ''' </summary>
        ''' <param name="hDIB">A constant intermediate used to identify device independent bitmaps.</param>
        ''' <param name="nFormat">The desired serialization format</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function DIB_GetAsFormat(ByVal hDIB As Integer, ByVal nFormat As Integer) _
                As Byte()

            If Me.Process IsNot Nothing Then
                Return Me.Process.DIB_GetAsFormat(hDIB, nFormat)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Tells the API to disable or enable the drivers modal window events
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function DisableParent(ByVal value As Boolean) As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.DisableParent(value)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' If the current source device state is less than 5, it moves to state 4. 
        ''' If the current source device state is 5, it moves to state 4.
        ''' </summary>
        ''' <remarks></remarks>
        Private Function DisableSource() As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.DisableSource()
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' If the current source device state is 4, it moves to state 5.
        ''' If the current source manager device state is 3, it moves to state 4.
        ''' </summary>
        ''' <remarks></remarks>
        Private Function EnableSource() As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.EnableSource()
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Enable duplex scanning.  If this function is called on a device without duplex support it will 
        ''' generate an exception.  This function should be called in state 5.
        ''' </summary>
        ''' <param name="value">True/False</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function EnableDuplex(ByVal value As Boolean) As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.EnableDuplex(value)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Ends a multipage file at the end of a multipage scan.
        ''' </summary>
        ''' <remarks></remarks>
        Private Function EndMultipageFile() As Integer

            If Me.Process IsNot Nothing Then
                Return Me.Process.EndMultipageFile()
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' If the current source device state is 6, it moves to state 5.  
        ''' This function should be called after each Acquire call. If the function returns a number of remaining 
        ''' sheets is 0, it means the scanner device is no longer going to offer data to the application, 
        ''' the device transition back to state 4.
        ''' </summary>
        ''' <remarks></remarks>
        Private Function EndXfer() As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.EndXfer()
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Obtains the duplex modes supported by the device
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetDuplexSupport() As TwainDuplexMode

            If Me.Process IsNot Nothing Then
                Return CType(Me.Process.GetDuplexSupport(), TwainDuplexMode)
            End If
            Return TwainDuplexMode.None

        End Function

        ''' <summary>
        ''' Determines whether or not the device offers the given capability
        ''' </summary>
        ''' <param name="ability">The ability to check for</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function IsCapAvailable(ByVal ability As TwainDeviceAbility) As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.IsCapAvailable(ability)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Determines whether or not the device has finished transferring
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function IsDone() As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.IsDone()
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Determines whether or not there are pages in the document feeder
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function IsFeederLoaded() As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.IsFeederLoaded()
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Obtains the last error code reported by the twain interface
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function LastErrorCode() As Integer

            If Me.Process IsNot Nothing Then
                Return Me.Process.LastErrorCode()
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' If the current source manager device state is 1, it moves to state 2.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function LoadSourceManager() As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.LoadSourceManager()
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Sets the logging level of the twain interface
        ''' </summary>
        ''' <param name="value">The logging level</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function LogFile(ByVal value As Integer) As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.LogFile(value)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Sends a message to the twain source manager
        ''' </summary>
        ''' <param name="DG">A constant identifying which function group to query</param>
        ''' <param name="DAT">A constant identifying which function to query</param>
        ''' <param name="MSG">A constant identifying which function command to run</param>
        ''' <param name="pData">The data buffer</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function Mgr(ByVal DG As TwainDataGroup, ByVal DAT As TwainDataItem, ByVal MSG As TwainMessage, ByRef pData() As Byte) As Boolean

            If Me.Process IsNot Nothing Then
                ' The enum arguments go to the process as plain Integers. pData is ByRef, so the
                ' process may fill or replace the buffer.
                Return Me.Process.Mgr(CInt(DG), CInt(DAT), CInt(MSG), pData)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' If the current source manager device state is 2, it moves to state 3. 
        ''' If the current device state is 1, it moves to state 2.
        ''' </summary>
        ''' <remarks></remarks>
        Private Function OpenSourceManager() As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.OpenSourceManager()
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' If the current source manager device state is 3, it moves to state 4.
        ''' </summary>
        ''' <param name="SourceName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function OpenSource(ByVal SourceName As String) As Boolean

            ' Blank or whitespace names are refused and give False without reaching the process.
            If Me.Process IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(SourceName) Then
                Return Me.Process.OpenSource(SourceName)
            End If
            Return Nothing

        End Function

        Private Function OpenDefaultSource() As Boolean

            ' GetDefaultTwainSource may open the source manager first, and the name it gives may
            ' be Nothing when there is no default.
            If Me.Process IsNot Nothing Then

                ' Grab whatever the system default device is
                Dim DefaultSource As String = Me.GetDefaultTwainSource()

                ' Open the system default source
                Return Me.Process.OpenSource(DefaultSource)

            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Used to report the last error message
        ''' </summary>
        ''' <param name="value">The message to report</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function ReportLastError(ByVal value As String) As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.ReportLastError(value)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Resets a capability of the device to its default value
        ''' </summary>
        ''' <param name="ability">The ability to reset</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function Reset(ByVal ability As TwainDeviceAbility) As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.Reset(ability)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Causes a Device Dependent API to be reset to its default state, this is a toggle method that toggles on 
        ''' and off volatile capabilities that persist at the device driver level.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function ResetDeviceBoolean(ByVal ability As TwainDeviceAbility) As Boolean

            Return Me.Reset(ability)

        End Function

#End Region

#Region " Column Procedures "

        ''' <summary>
        ''' Asks the subscribers whether or not scanning should continue
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function OnContinueScanning() As Boolean

            ' Assume we are done scanning and will not continue
            Dim bContinueScanning As Boolean = False

            ' Give the user the chance to set this to True
            RaiseEvent ContinueScanning(bContinueScanning)

            ' Stays False when there are no subscribers, so a tray scan then stops after one page.
            ' With several handlers the same variable is passed ByRef to each in turn, so the last
            ' handler's value decides.
            Return bContinueScanning

        End Function

#End Region

#Region " Property Procedures "

        ''' <summary>
        ''' Converts the acquired device independent bitmap into JPEG frames and
        ''' passes each frame to the subscribers.
        ''' </summary>
        ''' <param name="hDIB">A constant intermediate used to identify device independent bitmaps.</param>
        ''' <remarks></remarks>
        Private Sub OnImageScanned(ByVal hDIB As Integer)

            Try
            ' Convert the supplied device independant bitmap pointer to a byte array
            Dim ScanBytes() As Byte = Me.DIB_GetAsFormat(hDIB, 0)
            ' The format 0 requested above is TwainFileFormat.TIFF, which can hold several pages;
            ' that is why the frames are walked below.
            If ScanBytes IsNot Nothing Then

                ' If the device returned image data
                If ScanBytes.Length > 0 Then

                    ' Frames are counted along the first frame dimension, and the loop bound is
                    ' the count minus one. A three-page TIFF gives indexes 0 to 2 and raises
                    ' ImageScanned three times, once per frame.
                    Try

                        ' Create a memory stream from the data
                        Using InputStream As New System.IO.MemoryStream

                            ' Point the stream pointer to the beginning of the stream.
                            InputStream.Write(ScanBytes, 0, ScanBytes.Length)
                            ' Write leaves the position at the end, so the stream is rewound
                            ' before decoding. Image.FromStream needs its stream open for the
                            ' image's lifetime, which is why the image's Using sits inside the
                            ' stream's.
                            InputStream.Seek(0, System.IO.SeekOrigin.Begin)

                            ' Create a new datatype image byte array
                            Using GDIImage As System.Drawing.Image = _
                                  System.Drawing.Image.FromStream(InputStream)

                                ' Get a reference to the first frame dimensions list
                                Dim GDIFrameDimension As New Drawing.Imaging.FrameDimension(GDIImage.FrameDimensionsList.First())

                                ' Determine the total number of frames in the image
                                Dim TotalFrames As Integer = GDIImage.GetFrameCount(GDIFrameDimension) - 1

                                ' For each frame in the image
                                For CurrentIndex = 0 To TotalFrames

                                    ' Set GDIImage to the current frame
                                    GDIImage.SelectActiveFrame(GDIFrameDimension, CurrentIndex)

                                    ' Create a new memory bitmap out of the current frame
                                    Using MemoryBitmap As New System.Drawing.Bitmap(GDIImage)

                                        ' Create an output stream
                                        Using OutputStream As New System.IO.MemoryStream

                                            ' Write the frame as a JPEG
                                            MemoryBitmap.CopyTo(OutputStream, System.Drawing.Imaging.ImageFormat.Jpeg, 25)

                                            ' Then return the frame data
                                            Dim OutputData() As Byte = OutputStream.ToArray()

                                            ' Subscribers run synchronously on this thread inside
                                            ' the scan loop. An exception from one skips the
                                            ' remaining frames and ends the scan through the
                                            ' caller's Catch.
                                            Try

                                                ' Notify the subscriber
                                                RaiseEvent ImageScanned(OutputData)

                                            Finally

                                                ' Erase only drops this local reference. The array
                                                ' was passed to the subscribers by reference, so a
                                                ' subscriber that kept it still holds the same
                                                ' bytes.
                                                Erase OutputData
                                                OutputData = Nothing

                                            End Try

                                        End Using

                                    End Using

                                Next

                            End Using

                        End Using

                    Finally

                        ' Free the memory
                        Erase ScanBytes
                        ' The outer Finally runs even when decoding or a subscriber throws, so the DIB
                        ' is released before the exception reaches the scan loop, whose Catch then
                        ' shuts the device down completely.
                        ScanBytes = Nothing

                    End Try

                End If

            End If
            Finally

                ' Implicitly canceled
                Me.DIB_Free(hDIB)

            End Try
        End Sub

        ''' <summary>
        ''' Determines whether or not the given source string is for a camera
        ''' </summary>
        ''' <param name="Value">The source string</param>
        ''' <returns>True if the source is a camera</returns>
        ''' <remarks></remarks>
        Private Function IsCamera(ByVal Value As String) As Boolean
            ' Case-insensitive substring test on the whole name; for example, "USB Camera 2" is a
            ' camera. Nothing or empty is never a camera.
            Return Not String.IsNullOrEmpty(Value) AndAlso Value.ToLower.Contains("camera")
        End Function

        ''' <summary>
        ''' Determines whether or not the given source string is for a WIA
        ''' </summary>
        ''' <param name="Value">The source string</param>
        ''' <returns>True if the source is a WIA</returns>
        ''' <remarks></remarks>
        Private Function IsWIA(ByVal Value As String) As Boolean
            ' Case-insensitive substring test; for example, "WIA-Flatbed" is a WIA source. Nothing
            ' or empty is not.
            Return Not String.IsNullOrEmpty(Value) AndAlso Value.ToLower.Contains("wia-")
        End Function

        ''' <summary>
        ''' Initiates the scanning process
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Scan() As TwainResult

            ' Determine where we will scan from, a tray or a feeder
            If Not Me.ScanFromFeederSelected OrElse Me.IsCamera(Me.ImagingSource) Then

                ' Scan the document
                Return ScanFromTray()

            Else

                ' Scan the document
                Return ScanFromFeeder()

            End If

        End Function

#End Region

#Region " Scanning Support "

        ''' <summary>
        ''' Scans one page from the input tray.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function ScanFromTray() As TwainResult

            ' Create a buffer
            Dim bContinueScanning As Boolean = False
            ' Create a temp variable
            Dim CountScanned As Integer = 0
            ' Create a temp variable
            Dim hDIB As Integer = 0

            ' Catch any errors
            Try

                ' Repeat the scanning process until the user cancels the operation 
                ' or something goes wrong.
                Do

                    ' Make sure the device is ready to scan
                    Me.SetDeviceState(Scanning.TwainManager.TwainDeviceState.ManagerOpen)

                    ' If the scan will work, do it
                    If Me.SetDeviceState(Scanning.TwainManager.TwainDeviceState.SourceOpen, True) Then

                        ' Center the dialog, just in case modal events were postponed
                        Me.SetWindowPosition()

                        ' Scan a page
                        hDIB = Me.Acquire()

                        ' If there was no page acquired
                        If hDIB = 0 Then

                            ' Stop scanning
                            Exit Do

                        Else

                            ' Increase the number of pages scanned
                            CountScanned = CountScanned + 1

                            ' Call this routine which will make an event calls to the public interface
                            Me.OnImageScanned(hDIB)

                        End If

                    Else

                        ' Reached when the step up to SourceOpen fails, and SetDeviceState has
                        ' already run Shutdown() by then. Each pass of this loop steps down to
                        ' ManagerOpen and back up with bForScan True. The source is therefore
                        ' reopened and SetScanningParameters applied again for every page.
                        Return TwainResult.DeviceOffline

                    End If

                    ' Scan another page
                    bContinueScanning = Me.OnContinueScanning()

                    ' Repeat until we are through
                Loop While bContinueScanning

                ' Make sure the device can be shutdown
                Me.SetDeviceState(Scanning.TwainManager.TwainDeviceState.ManagerOpen)

                ' Return the number of pages scanned
                If (CountScanned > 0) Then
                    Return TwainResult.Success
                Else
                    ' Zero pages means the first Acquire returned 0, which also happens when there
                    ' is no process. The loop exits before ContinueScanning is raised, so
                    ' subscribers are not asked.
                    Return TwainResult.NoPagesScanned
                End If

            Catch Ex As Exception

                ' Return the excetion message
                Me.LastExceptionMessage = Ex.Message

                ' Shutdown the device
                Me.SetDeviceState(Scanning.TwainManager.TwainDeviceState.None)

            End Try
            ' Reached only after an exception. The None target closed the IPC process and cleared
            ' Process, LicenseLoaded and ImagingSource, so every wrapper returns its default until
            ' a new Process is assigned.
            Return TwainResult.DeviceOffline

        End Function

        ''' <summary>
        ''' Scans all pages from the input feeder.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function ScanFromFeeder() As TwainResult

            ' Create a temp variable
            Dim CountScanned As Integer = 0
            ' Create a temp variable
            Dim hDIB As Integer = 0
            ' Create a temp variable
            Dim bKeepFeeding As Boolean = True

            ' Catch any errors
            Try


                ' Make sure the device is ready to scan
                If Me.SetDeviceState(Scanning.TwainManager.TwainDeviceState.SourceOpen, True) Then

                    ' If the feeder is not loaded
                    If Not Me.IsFeederLoaded() Then

                        ' Stop scanning
                        Me.SetDeviceState(Scanning.TwainManager.TwainDeviceState.ManagerOpen)
                        Return TwainResult.NoPagesFound

                    End If

                    ' Repeat the scanning process until the user cancels the operation 
                    ' or something goes wrong.
                    Do

                        ' Center the dialog, just in case modal events were
                        ' postponed
                        Me.SetWindowPosition()

                        ' Initiate a scanning prompt
                        hDIB = Me.Acquire()

                        ' If there was no page acquired
                        If hDIB = 0 Then

                            ' Stop scanning
                            Exit Do

                        Else

                            ' Increase the number of pages scanned
                            CountScanned = CountScanned + 1

                            ' Call this routine which will make an event calls to the public interface
                            Me.OnImageScanned(hDIB)

                        End If

                        ' Reopen the source if the device fell back below it
                        If Me.State() < Scanning.TwainManager.TwainDeviceState.SourceOpen Then
                            ' Reopening with bForScan True applies SetScanningParameters again.
                            ' After this check the loop goes on while IsDone is False; once IsDone
                            ' is True it goes on only while IsFeederLoaded still reports pages.
                            Me.SetDeviceState(Scanning.TwainManager.TwainDeviceState.SourceOpen, True)
                        End If

                        ' If the scanning reached the end, we need to know
                        bKeepFeeding = If(Not Me.IsDone(), True, Me.IsFeederLoaded())

                        ' Keep going until either the tray or the feeder is emptied
                    Loop While bKeepFeeding

                    ' Make sure the device can be shutdown
                    Me.SetDeviceState(Scanning.TwainManager.TwainDeviceState.ManagerOpen)

                    ' Return the number of pages scanned
                    If (CountScanned > 0) Then
                        Return TwainResult.Success
                    Else
                        Return TwainResult.NoPagesScanned
                    End If

                Else

                    ' The source did not open. The NoPagesFound return above steps down to
                    ' ManagerOpen first, so an empty feeder does not leave the source open.
                    Return TwainResult.DeviceOffline

                End If

            Catch Ex As Exception

                ' Return the excetion message
                Me.LastExceptionMessage = Ex.Message

                ' Shutdown the device
                Me.SetDeviceState(Scanning.TwainManager.TwainDeviceState.None)

            End Try
            ' Reached only after an exception, once the None target has closed the IPC process and
            ' cleared Process, LicenseLoaded and ImagingSource.
            Return TwainResult.DeviceOffline

        End Function

#End Region

#Region " Sets "

        ''' <summary>
        ''' Select the document feeder as the input source.
        ''' </summary>
        ''' <param name="value">True to select the feeder as the input source.</param>
        ''' <remarks></remarks>
        Private Function SelectFeeder(value As Boolean) As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.SelectFeeder(value)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Sets the application key
        ''' </summary>
        ''' <param name="value"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function SetApplicationKey(ByVal value As Integer) As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.SetApplicationKey(value)
            End If
            Return Nothing

        End Function

        Private Function SetAppTitle(ByVal value As String) As Boolean

            If Me.Process IsNot Nothing Then
                Me.Process.SetAppTitle(value)
                ' Returns True whenever a process exists, whatever SetAppTitle did.
                Return True
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Enables or disables automatic brightness adjustments.  This function generates an exception if
        ''' the device does not support automatic brightness adjustments.
        ''' </summary>
        ''' <param name="value">True to enable, false to disable</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function SetAutoBright(ByVal value As Boolean) As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.SetAutoBright(value)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Enables or disables automatic cropping and/or specifies the software to be used in cropping the images.
        ''' </summary>
        ''' <param name="value">The type of cropping to enable.</param>
        ''' <remarks></remarks>
        Private Function SetAutoCrop(ByVal value As TwainCroppingMode) As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.SetAutoCrop(value)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Enables or disables automatic deskewing and/or specifies the software to be used in deskewing the images.
        ''' </summary>
        ''' <param name="value">The type of deskew mode to enable.</param>
        ''' <remarks></remarks>
        Private Function SetAutoDeskew(ByVal value As TwainDeskewMode) As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.SetAutoDeskew(value)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Enable automatic feeding of paper.  Don't enable automatic feeding if the device doesn't 
        ''' support a document feeder.  This function should be executed when the object is in state 4.
        ''' </summary>
        ''' <param name="value">True to enable automatic feeding, false to disable.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function SetAutoFeed(ByVal value As Boolean) As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.SetAutoFeed(value)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Enable automatically scaning of paper.  This function is called before acquisition of an image occurrs.
        ''' </summary>
        ''' <param name="value">True to enable automatic scanning, false to disable.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function SetAutoScan(ByVal value As Boolean) As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.SetAutoScan(value)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Sets the bit depth for the output graphics form of the next scan.
        ''' </summary>
        ''' <param name="value">The bit depth requred.</param>
        ''' <remarks></remarks>
        Private Function SetBitDepth(value As Integer) As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.SetBitDepth(value)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Enable a functional ability of a device by the ability constant.
        ''' </summary>
        ''' <param name="ability">The ability constnat</param>
        ''' <param name="value">True/False</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function SetCapBool(ByVal ability As TwainDeviceAbility, ByVal value As Boolean) _
            As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.SetCapBool(ability, value)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Enable a functional ability of a device by the ability constant.
        ''' </summary>
        ''' <param name="ability">The ability constnat</param>
        ''' <param name="value">True/False</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function SetDeviceBoolean(ByVal ability As TwainDeviceAbility, ByVal value As Boolean) _
            As Boolean

            Return SetCapBool(ability, value)

        End Function

        ''' <summary>
        ''' Set up the device states and perform additional functions based on specific current state
        ''' </summary>
        ''' <param name="CurrentState">The Target Device State</param>
        ''' <param name="bForScan">Indicates if the device is going to be used for scanning</param>
        ''' <remarks></remarks>
        Private Sub SetDeviceStateParameters(CurrentState As TwainDeviceState, Optional ByVal bForScan As Boolean = False)
            ' Init values based on the current device state
            Select Case CurrentState

                ' Applied each time the walk climbs into ManagerOpen, before any source is opened.
                Case TwainDeviceState.ManagerOpen

                    ' Hide the User Interface at all times
                    Me.SetHideUI(True)
                    Me.SuppressErrorMessages(True)

                ' Cameras keep their driver UI; every other source has it hidden.
                Case TwainDeviceState.SourceOpen

                    ' Device is ready to use, hide unecessary twain ui
                    Me.SetHideUI(Not Me.IsCamera(Me.ImagingSource))

                    ' Always release the modal events when the source is open
                    Me.DisableParent(False)

                    ' If used for scanning
                    If bForScan Then

                        ' Set the default scanning properties
                        Me.SetScanningParameters()

                    End If

                ' SourceEnabled and ReadyToScan add no settings.
                Case TwainDeviceState.SourceEnabled
                    ' Nothing at this point
                Case TwainDeviceState.ReadyToScan
                    ' Nothing is here right now
            End Select
        End Sub


        ''' <summary>
        ''' Hides the user interface during image transfer, and hides the user interface during device setup.
        ''' </summary>
        ''' <param name="value">True to hide the UI, false to show the UI.</param>
        ''' <remarks></remarks>
        Private Function SetHideUI(ByVal value As Boolean) As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.SetHideUI(value)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Enable the imaging software displayed progress indicators.  This function generates an exception if
        ''' the device does not support indicators.
        ''' </summary>
        ''' <param name="value">True to enable, false to disable</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function SetIndicators(ByVal value As Boolean) As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.SetIndicators(value)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Specifies a relative quality level to be used when serializing images.
        ''' </summary>
        ''' <param name="value">A quality level.</param>
        ''' <remarks></remarks>
        Private Function SetJpegQuality(value As Integer) As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.SetJpegQuality(value)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Enable the light path.  This function generates an exception if the device does not support
        ''' a light path.
        ''' </summary>
        ''' <param name="value">True to enable, false to disable</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function SetLightPath(ByVal value As Boolean) As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.SetLightPath(value)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Sets the folder the twain interface writes its log to
        ''' </summary>
        ''' <param name="sFileName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function SetLogFolder(ByVal sFileName As String) As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.SetLogFolder(sFileName)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Enable multiple transfers of images
        ''' </summary>
        ''' <param name="value">True to enable, false to disable</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function SetMultiTransfer(ByVal value As Boolean) As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.SetMultiTransfer(value)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Select the paper size to scan.
        ''' </summary>
        ''' <param name="value">The paper size to scan</param>
        ''' <remarks></remarks>
        Private Function SetPaperSize(ByVal value As TwainPaperSize) As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.SetPaperSize(value)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Select the pixel type to scan
        ''' </summary>
        ''' <param name="value">The pixel type to scan</param>
        ''' <remarks></remarks>
        Private Function SetPixelType(ByVal value As TwainPixelType) As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.SetPixelType(value)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Specifies the resolution that the scanning device will scan the next image at
        ''' </summary>
        ''' <param name="value">The new desired resolution in dots per inch.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function SetResolution(value As Double) As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.SetResolution(value)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' This sub should be called once when the scanning information is initialized and correct for 
        ''' scanner hardware with a single footplate and single paper feed scanning method like the ADS-2000.  You still need to call the seperate 
        ''' scan from tray and scan from input stack to scan.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub SetScanningParameters()

            ' Set the input mode
            Me.SelectFeeder(Me.ScanFromFeederSelected)

            ' Set the largest paper size for all devices despite if the 
            ' scanning will be duplex or a letter will be scanned because this
            ' increases picture quality.
            Me.SetPaperSize(TwainManager.TwainPaperSize.Letter)

            ' Specifies the pixel type of the image to be acquired.
            Me.SetPixelType(TwainManager.TwainPixelType.RGB)

            ' Specifies the bit depth of the image to be acquired, ignore the error
            If Not Me.IsCamera(Me.ImagingSource) Then
                ' RGB at 24 bits is 8 bits per channel. Cameras skip the bit depth call.
                Me.SetBitDepth(24)
            End If

            ' Specifies that images be measured in inches.
            Me.SetUnits(TwainManager.TwainUnits.Inches)

            ' Set the scanning resolution to the most robust resolution setting possible
            '  to increase picture quality.
            Me.SetResolution(200)

            ' Set the largest paper size for all devices despite if the 
            ' scanning will be duplex or a letter will be scanned because this
            ' increases picture quality.
            Me.SetPaperSize(Scanning.TwainManager.TwainPaperSize.Letter)

            ' Set the cropping mode
            Me.SetAutoCrop(Scanning.TwainManager.TwainCroppingMode.None)

            ' Set the deskew mode
            Me.SetAutoDeskew(TwainManager.TwainDeskewMode.None)

            ' Event will occure with batch scanning if not set
            Me.SetAutoScan(True)

            ' Will generate an error if used with a scanner that can't scan from a feeder
            If Not Me.IsCamera(Me.ImagingSource) Then
                ' Cameras skip auto feed. Other devices get auto feed exactly when the feeder is
                ' selected, after SelectFeeder has already chosen the input.
                Me.SetAutoFeed(Me.ScanFromFeederSelected)
            End If

            ' Don't generate an error if used for a device that has no indicators
            If Me.DeviceSupports(TwainDeviceAbility.Indicators) Then
                ' Indicators are set both as a capability and through SetIndicators, and only when
                ' the driver reports the capability.
                Me.SetDeviceBoolean(TwainDeviceAbility.Indicators, True)
                Me.SetIndicators(True)
            End If

            ' Set duplex mode
            Dim IsDuplexDesired As Boolean = False

            ' If we are going to scan from the feeder
            If Me.ScanFromFeederSelected Then
                ' Then set the duplex mode based on whether or not the user wants duplex mode and
                ' whether or not the device has a duplex feeder
                IsDuplexDesired = Me.EnableDuplex(Me.ScanDuplexSelected)

            Else ' If the user wants to scan from the tray

                ' We do not allow cameras to scan duplex
                If Me.IsCamera(Me.ImagingSource) Then

                    ' Disable duplex mode
                    Me.EnableDuplex(False)
                    ' IsDuplexDesired holds the result of EnableDuplex, not ScanDuplexSelected.
                    ' Multiple transfers with a count of -1 (every page) follow when it is True,
                    ' or when the feeder is selected on a device without duplex. Otherwise there
                    ' is one transfer per Acquire, so a camera on the tray always gets the single
                    ' transfer.
                    IsDuplexDesired = False

                Else

                    ' Set the duplex mode based on whether or not the user wants duplex mode
                    IsDuplexDesired = Me.EnableDuplex(Me.ScanDuplexSelected)

                End If

            End If

            ' Set whether or not to scan multiple pages to a multipage file
            If IsDuplexDesired OrElse (Me.ScanFromFeederSelected AndAlso Not Me.CanScanDuplex) Then

                ' Always enable multiple transfers if there is more than one pass to grab
                Me.SetMultiTransfer(True)

                ' Put the driver in a read mode to automatically scan from the feeder
                ' until the document either runs out or the device driver mechanism cubby is full.
                Me.SetXferCount(-1)

            Else

                ' Otherwise we can scan one-sided documents from the tray or documents
                ' from the feeder that do not support duplex scanning, one at a time.
                Me.SetMultiTransfer(False)

                ' we just want a one-at-a-time feed from the tray
                Me.SetXferCount(1)

            End If

        End Sub

        ''' <summary>
        ''' Specifies the unit of measure to be used in later window calls and return by additional twain calls.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function SetUnits(ByVal value As TwainUnits) As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.SetUnits(value)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Places the dialog at the center of the primary screen.
        ''' </summary>
        ''' <remarks></remarks>
        Private Function SetWindowPosition() As Boolean

            If Me.Process IsNot Nothing Then
                ' The point passed is half the primary screen size, computed with integer
                ' division; for example, 1920 × 1080 gives 960, 540. These are WPF
                ' device-independent units, so on a scaled display they are not physical pixels.
                Return Me.Process.SetWindowPosition( _
                        CInt(System.Windows.SystemParameters.PrimaryScreenWidth) \ 2, _
                        CInt(System.Windows.SystemParameters.PrimaryScreenHeight) \ 2, _
                        0, 0)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Specifies the number of images to transfer during single or multipage file transfers.
        ''' </summary>
        ''' <param name="value">The number of pages to transfer.
        ''' <ul>
        ''' <li>A value of -1 specifies all pages in the ADF should be transferred. This value should be used by default.</li>
        ''' <li>A value of 0 means that no images will be transferred. Primarily useful when getting header information with DG_IMAGE/DAT_IMAGEFILETRANSFER/MSG_GET.</li>
        ''' <li>A value of 1 or larger specifies the number of sheets to capture.</li>
        ''' </ul>
        ''' </param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function SetXferCount(ByVal value As Integer) As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.SetXferCount(value)
            End If
            Return Nothing

        End Function

#End Region

#Region " Communication Procedures "

        ''' <summary>
        ''' Shuts the device down completely and closes the IPC process.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ExitProcess()

            ' The None target always ends in Shutdown(True), even when stepping down fails, so
            ' afterward the IPC process is closed and Process is Nothing.
            Me.SetDeviceState(TwainDeviceState.None)

        End Sub

        ''' <summary>
        ''' If the current source device state is 2, it moves to state 1.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function Shutdown(Optional ByVal bCloseIPCProcess As Boolean = False) As Boolean

            If Me.Process IsNot Nothing Then

                ' Exit to the first state
                Dim bShutdownState As Boolean = Me.Process.Shutdown()

                ' Closing the IPC process also clears Process, LicenseLoaded and ImagingSource, so
                ' the manager needs a new Process before it can work again.
                If bCloseIPCProcess Then
                    ' Shutdown the IPC process
                    Me.Process.ExitProcess()
                    ' Null the reference
                    Me.Process = Nothing
                    ' Set the license not loaded
                    Me.LicenseLoaded = False
                    ' Forget the selected imaging source
                    Me.ImagingSource = Nothing
                End If

                Return bShutdownState

            Else

                ' Without a process the same fields are still cleared when asked, and False is
                ' returned.
                If bCloseIPCProcess Then
                    ' Null the reference
                    Me.Process = Nothing
                    ' Set the license not loaded
                    Me.LicenseLoaded = False
                    ' Forget the selected imaging source
                    Me.ImagingSource = Nothing
                End If

                Return False

            End If

        End Function

        ''' <summary>
        ''' Obtains the current device state
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function State() As TwainDeviceState

            If Me.Process IsNot Nothing Then
                Return CType(Me.Process.State(), TwainDeviceState)
            End If
            ' Nothing here is None (0), below every real state, so a walk starting from it finds
            ' no step to take.
            Return Nothing

        End Function

        ''' <summary>
        ''' Beware, suppress error messages can hide error exceptions.
        ''' </summary>
        ''' <param name="value">True to supress error messages, False otherwise.</param>
        ''' <remarks></remarks>
        Private Function SuppressErrorMessages(ByVal value As Boolean) As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.SuppressErrorMessages(value)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Loads the twain license
        ''' </summary>
        ''' <param name="sLicensee">The licensee name</param>
        ''' <param name="nKey">The license key</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function UniversalLicense(ByVal sLicensee As String, _
                                          ByVal nKey As Integer) As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.UniversalLicense(sLicensee, nKey)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' If the current source manager device state is 2, it moves to state 1.
        ''' </summary>
        ''' <remarks></remarks>
        Private Function UnloadSourceManager() As Boolean

            If Me.Process IsNot Nothing Then
                Return Me.Process.UnloadSourceManager()
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Set the device state of the IPC to the desired state
        ''' </summary>
        ''' <param name="DesiredState">The desired state to set the device</param>
        ''' <remarks></remarks>
        Public Function SetDeviceState(ByVal DesiredState As TwainDeviceState, Optional ByVal bForScan As Boolean = False) As Boolean

            ' Convert Zero to the Valid State
            Dim ValidDesiredState As TwainDeviceState = _
                    If(DesiredState = Scanning.TwainManager.TwainDeviceState.None, _
                       Scanning.TwainManager.TwainDeviceState.ManagerNotLoaded, DesiredState)

            ' Create a temporary variable to hold the current state
            Dim CurrentState As TwainDeviceState = Me.GetDeviceState()

            ' Create a local iteration variable
            Dim Iterations As Integer = 0

            ' Loop while the desired state doesn't equal the current state and
            ' we have not iterated more than 6 times
            Do While ValidDesiredState <> CurrentState AndAlso Iterations < 7

                ' If we have to step the device down
                If CurrentState > ValidDesiredState Then

                    ' Each pass moves the device at most one state and then reads the real state
                    ' back. The longest walk, from Scanning (7) down to ManagerNotLoaded (1),
                    ' takes six passes, so the cap of seven leaves one spare. A step that reports
                    ' success without changing the state is repeated until the cap.
                    Select Case CurrentState

                        ' CurrentState > MaxStateIterations
                        Case Scanning.TwainManager.TwainDeviceState.MaxStateIterations

                            ' Abort any pending transfers...
                            If (Me.EndXfer()) Then
                                ' From Scanning, ending the current transfer is tried first, and
                                ' aborting all pending transfers only if that fails. If neither
                                ' works the walk gives up.
                                CurrentState = Me.GetDeviceState()
                            ElseIf (Me.AbortAllPendingXfers()) Then
                                CurrentState = Me.GetDeviceState()
                            Else
                                ' Setting Iterations to 7 ends the loop once the increment below
                                ' runs. The walk then counts as failed, so DisableParent(False)
                                ' and Shutdown() run, the IPC process stays alive and the function
                                ' returns False, unless the original target was None.
                                Iterations = 7
                            End If

                        Case Scanning.TwainManager.TwainDeviceState.ReadyToScan

                            ' Multipage files were previously active
                            If (Me.EndMultipageFile() = 0) Then
                                ' EndMultipageFile reports success as 0, the opposite of the
                                ' Boolean steps around it. With no process the wrapper also
                                ' returns 0, which this step counts as success.
                                CurrentState = Me.GetDeviceState()
                            Else
                                Iterations = 7
                            End If

                        Case Scanning.TwainManager.TwainDeviceState.SourceEnabled

                            ' Disable the driver
                            If (Me.DisableSource()) Then
                                CurrentState = Me.GetDeviceState()
                            Else
                                Iterations = 7
                            End If

                        Case Scanning.TwainManager.TwainDeviceState.SourceOpen

                            ' Close the driver
                            If (Me.CloseSource()) Then
                                CurrentState = Me.GetDeviceState()
                            Else
                                Iterations = 7
                            End If

                        Case Scanning.TwainManager.TwainDeviceState.ManagerOpen

                            ' Close the source message server/manager
                            If (Me.CloseSourceManager()) Then
                                CurrentState = Me.GetDeviceState()
                            Else
                                Iterations = 7
                            End If

                        Case Scanning.TwainManager.TwainDeviceState.ManagerLoaded

                            ' Unload the source message server/manager
                            If (Me.UnloadSourceManager()) Then

                                CurrentState = Me.GetDeviceState()

                            Else
                                Iterations = 7
                            End If

                        Case Scanning.TwainManager.TwainDeviceState.ManagerNotLoaded

                            ' Ok, so there is nothing left to unload, do nothing

                    End Select

                Else

                    ' No Case handles None (0), which GetDeviceState reports when there is no
                    ' process or the state query throws. The loop then spins to the cap without
                    ' acting, and the call fails unless the target was None, in which case the IPC
                    ' process is still closed.
                    Select Case CurrentState

                        ' Stepping up from ReadyToScan or Scanning is never done here. The
                        ' exception reaches the caller, and in the scan routines it lands in their
                        ' Catch, which shuts everything down.
                        Case Scanning.TwainManager.TwainDeviceState.MaxStateIterations

                            ' Document should not be beginning to scan here
                            Throw New NotSupportedException("Document scanning " & _
                                    "should not be called from here!")

                        Case Scanning.TwainManager.TwainDeviceState.ReadyToScan

                            ' Document should not be beginning to scan here
                            Throw New NotSupportedException("Document scanning " & _
                                "should not be called from here!")

                        Case Scanning.TwainManager.TwainDeviceState.SourceEnabled

                            ' A request for ReadyToScan from SourceEnabled returns True at once
                            ' and skips the final DisableParent(False). Any other higher target
                            ' from SourceEnabled throws.
                            If ValidDesiredState = Scanning.TwainManager.TwainDeviceState.ReadyToScan Then

                                ' Document was previously scanning
                                Return True

                            Else

                                Throw New NotSupportedException("Preparing document scanning should not " & _
                                    "be called from here!")

                            End If


                        Case Scanning.TwainManager.TwainDeviceState.SourceOpen

                            ' Enable the driver
                            If (Me.EnableSource()) Then

                                CurrentState = Me.GetDeviceState()
                                ' Parameters are applied for the state just reached. Climbing
                                ' through ManagerOpen hides the UI and suppresses errors, and
                                ' reaching SourceOpen with bForScan True applies
                                ' SetScanningParameters.
                                Me.SetDeviceStateParameters(CurrentState, bForScan)

                            Else
                                Iterations = 7
                            End If

                        Case Scanning.TwainManager.TwainDeviceState.ManagerOpen

                            ' With no ImagingSource the system default source is opened. A name
                            ' made only of whitespace takes the second branch, where OpenSource
                            ' refuses it and the walk fails.
                            If Me.ImagingSource Is Nothing OrElse String.IsNullOrEmpty(Me.ImagingSource) Then

                                ' Open a source driver that hasn't already been opened yet
                                If (Me.OpenDefaultSource()) Then

                                    CurrentState = Me.GetDeviceState()
                                    Me.SetDeviceStateParameters(CurrentState, bForScan)

                                Else
                                    Iterations = 7
                                End If

                            Else

                                ' Open a source driver
                                If (Me.OpenSource(Me.ImagingSource)) Then

                                    CurrentState = Me.GetDeviceState()
                                    Me.SetDeviceStateParameters(CurrentState, bForScan)

                                Else
                                    Iterations = 7
                                End If

                            End If

                        Case Scanning.TwainManager.TwainDeviceState.ManagerLoaded

                            ' Open the source message server/manager
                            If (Me.OpenSourceManager()) Then

                                CurrentState = Me.GetDeviceState()
                                Me.SetDeviceStateParameters(CurrentState, bForScan)

                            Else
                                Iterations = 7
                            End If

                        Case Scanning.TwainManager.TwainDeviceState.ManagerNotLoaded

                            ' Load the source message server/manager
                            If (Me.LoadSourceManager()) Then

                                CurrentState = Me.GetDeviceState()
                                Me.SetDeviceStateParameters(CurrentState, bForScan)

                            Else
                                Iterations = 7
                            End If


                    End Select

                End If

                ' Count the iteration
                Iterations = Iterations + 1

            Loop

            ' Either shutdown completely ...
            If DesiredState = Scanning.TwainManager.TwainDeviceState.None Then
                ' Release the parent window if it is diabled
                Me.DisableParent(False)
                ' We can shutdown the app from the terminal state.
                Me.Shutdown(True)
                ' Success!
                Return True
            ElseIf Iterations >= 7 Then
                ' Release the parent window if it is diabled
                Me.DisableParent(False)
                ' Or close device driver, but nothing below us
                Me.Shutdown()
                ' Fail
                Return False
            End If
            ' Release the parent window while the source is not enabled
            If Not Me.GetDeviceState() > Scanning.TwainManager.TwainDeviceState.SourceOpen Then
                ' Release the parent window on which the ipc is bound
                Me.DisableParent(False)
            End If
            ' Success
            Return True

        End Function

        ''' <summary>
        ''' Obtains the current DeviceState of the device, this method gauges the present
        ''' state of the IPC connection to the scanning driver.  It is meant to be used
        ''' independently and inmediately after a call to SetDeviceState to validate the
        ''' new state of the device.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>The current device state or none</remarks>
        Public Function GetDeviceState() As TwainDeviceState

            ' Any exception while reading the state is swallowed and reported as None.
            Try

                ' Obtain the state information out of the IPC channel
                Return Me.State()

            Catch

                ' The current device state is none
                Return TwainDeviceState.None

            End Try

        End Function

        ''' <summary>
        ''' Method to call if a list of the available scanning sources
        ''' is desired.
        ''' </summary>
        ''' <returns>Returns a list of the twains device names recognized by this API</returns>
        ''' <remarks></remarks>
        Public Function GetTwainSources() As System.Collections.Generic.List(Of String)

            ' Buffer
            Dim Sources As New List(Of TwainSource)

            ' If the source manager is not open yet
            If Me.GetDeviceState() < Scanning.TwainManager.TwainDeviceState.ManagerOpen Then

                ' Then indicate we are planning on enumerating sources, we will reset the enumeration and
                ' start at the beginning.
                Me.SetDeviceState(Scanning.TwainManager.TwainDeviceState.ManagerOpen)

            End If

            ' Get the list of twain devices
            Do While Me.GetNextTwainSource(Sources)
                ' Withdrawing info
            Loop

            ' Both filters test ProductName, so a name containing "camera" or "wia-" in any letter
            ' case is dropped.
            If ExcludeCameras Then

                ' Remove Cameras
                Sources = Sources.Where(Function(s) Not Me.IsCamera(s.ProductName)).ToList()

            End If

            ' The result is sorted by product name with duplicate names removed. It is empty when
            ' nothing was enumerated, including when the manager could not be opened.
            If ExcludeWIAs Then

                ' Remove WIAs
                Sources = Sources.Where(Function(s) Not Me.IsWIA(s.ProductName)).ToList()

            End If

            ' Return list of unique product names, no repeats.
            Return Sources.OrderBy(Function(s) s.ProductName).Select(Function(s) s.ProductName).Distinct().ToList()

        End Function

        ''' <summary>
        ''' Gets the default twain source
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetDefaultTwainSource() As String

            ' Buffer
            Dim DefaultSource As String = Nothing

            ' If the source manager is not open yet
            If GetDeviceState() < TwainDeviceState.ManagerOpen Then

                ' Open the Source Manager
                SetDeviceState(TwainDeviceState.ManagerOpen)

            End If

            ' Get the default twain device name
            Dim OSTwainSource As TwainSource = Me.GetTwainSource(TwainManager.TwainDataGroup.DG_CONTROL, TwainManager.TwainDataItem.DAT_IDENTITY, TwainManager.TwainMessage.MSG_GETDEFAULT)

            ' The result is Nothing when the manager gives no default identity.
            If OSTwainSource IsNot Nothing Then

                DefaultSource = OSTwainSource.ProductName

            End If

            Return DefaultSource

        End Function

        ''' <summary>
        ''' This method enumerates the list of all connected twain devices.
        ''' </summary>
        ''' <param name="Sources">A list of twain sources retrieved.</param>
        ''' <returns>True if the 'next' twain device was discovered, false when all devices have been
        ''' enumerated.</returns>
        ''' <remarks></remarks>
        Private Function GetNextTwainSource(ByVal Sources As List(Of TwainSource)) As Boolean

            ' Returns true if a message identifying the next source is recieved, false if all sources have been identified
            Dim CurrentSource As TwainSource = Me.GetTwainSource(Tormevo.Clinic.ViewModel.Scanning.TwainManager.TwainDataGroup.DG_CONTROL, Tormevo.Clinic.ViewModel.Scanning.TwainManager.TwainDataItem.DAT_IDENTITY, If(Sources.Count = 0, Tormevo.Clinic.ViewModel.Scanning.TwainManager.TwainMessage.MSG_GETFIRST, Tormevo.Clinic.ViewModel.Scanning.TwainManager.TwainMessage.MSG_GETNEXT))

            ' The first call asks for MSG_GETFIRST because the list is empty, and later calls ask
            ' for MSG_GETNEXT. Enumeration restarts only when a caller begins with an empty list,
            ' and a Nothing from the manager ends it.
            If CurrentSource IsNot Nothing Then

                Sources.Add(CurrentSource)
                Return True

            Else

                Return False

            End If

        End Function

        ''' <summary>
        ''' Sends one identity request through the IPC process and copies the returned bytes into a
        ''' TwainSource. Returns Nothing when the request fails.
        ''' </summary>
        Private Function GetTwainSource(ByVal DataGroup As TwainManager.TwainDataGroup, _
                ByVal DataItem As TwainManager.TwainDataItem, _
                ByVal TwainMessage As TwainManager.TwainMessage) As TwainManager.TwainSource

            ' Get a result
            Dim ptr As IntPtr = IntPtr.Zero
            Try

                ' Buffer for the identity data
                Dim pData(Marshal.SizeOf(GetType(TW_IDENTITY)) - 1) As Byte

                ' Ask the source manager for the identity
                If Me.Mgr(DataGroup, DataItem, TwainMessage, pData) Then

                    ' Create a data structure to hold the identity information from the 
                    ' twain device
                    Dim idts As TW_IDENTITY = New TW_IDENTITY()
                    Dim impd As IntPtr = IntPtr.Zero
                    Try
                        ' The byte buffer is copied into unmanaged memory so PtrToStructure can
                        ' read it as TW_IDENTITY. The block is freed in the Finally even if
                        ' marshalling throws.
                        impd = Marshal.AllocHGlobal(Marshal.SizeOf(GetType(TW_IDENTITY)))
                        Marshal.Copy(pData, 0, impd, Marshal.SizeOf(GetType(TW_IDENTITY)))
                        idts = DirectCast(Marshal.PtrToStructure(impd, GetType(TW_IDENTITY)), TW_IDENTITY)
                    Finally
                        If (impd <> IntPtr.Zero) Then
                            Marshal.FreeHGlobal(impd)
                        End If
                    End Try

                    ' Buffer
                    Dim DefaultSource As New TwainSource

                    ' Write data into the buffer
                    DefaultSource.DeviceId = "0"
                    ' DeviceId is always "0" here, so sources cannot be told apart by it;
                    ' ProductName is the value the rest of the class uses to name a source.
                    DefaultSource.MajorVersionNumber = idts.Version.MajorNum
                    DefaultSource.MinorVersionNumber = idts.Version.MinorNum
                    ' Null strings from marshalling become empty strings, so ProductName is never
                    ' Nothing and the filters and sort in GetTwainSources need no null check.
                    DefaultSource.Info = String.Copy(If(idts.Version.Info, ""))
                    DefaultSource.Country = idts.Version.Country
                    DefaultSource.Language = idts.Version.Language
                    DefaultSource.ProtocolMajorVersionNumber = idts.ProtocolMajor
                    DefaultSource.ProtocolMinorVersionNumber = idts.ProtocolMinor
                    DefaultSource.Manufacturer = String.Copy(If(idts.Manufacturer, ""))
                    DefaultSource.ProductFamily = String.Copy(If(idts.ProductFamily, ""))
                    DefaultSource.ProductName = String.Copy(If(idts.ProductName, ""))
                    ' CInt raises OverflowException for a value above Integer.MaxValue when
                    ' overflow checks are on, the Visual Basic default.
                    DefaultSource.SupportedGroups = CInt(idts.SupportedGroups)

                    ' Return the source driver
                    Return DefaultSource

                End If

                ' Return Nothing
                Return Nothing

            Finally

                ' Release the buffer
                If (ptr <> IntPtr.Zero) Then
                    Marshal.FreeHGlobal(ptr)
                End If

            End Try

        End Function

        ''' <summary>
        ''' Opens the source to detect the feeder, tray and duplex abilities of the device and
        ''' sets the default scanning properties from them.
        ''' </summary>
        ''' <remarks>
        ''' The source manager is always unloaded afterward.
        ''' </remarks>
        Public Function CheckScannerSupport() As Scanning.TwainManager.TwainResult

            ' The source is opened without bForScan, so detection does not apply
            ' SetScanningParameters. The Finally unloads the source manager on every path,
            ' including the returns inside Try and after an exception.
            Try

                ' Try to get the source opened
                If Me.SetDeviceState(Scanning.TwainManager.TwainDeviceState.SourceOpen) Then

                    ' Set all easy to set global properties
                    Me.CanScanFromFeeder = Me.DetectedFeeder()

                    ' Check if the device supports duplex or multipage scanning
                    If Me.CanScanFromFeeder Then

                        ' Use the twain API to determine if this scanner supports duplex scanning
                        Dim DuplexMode As TwainDuplexMode = Me.GetDuplexSupport()

                        ' There are greater than zero duplex modes it is capable of
                        Me.CanScanDuplex = CInt(DuplexMode) > 0

                    Else

                        ' Devices that cannot scan from a feeder cannot scan from a feeder
                        ' duplex, even if this value is sometimes shown as true as a bug in the
                        ' twain communication api.  (scansnap ix500)
                        Me.CanScanDuplex = False

                    End If

                    ' Must follow DetectedFeeder, because DetectedScanTray reads
                    ' CanScanFromFeeder. For feeder devices it also calls SelectFeeder(False),
                    ' which leaves the tray selected on the driver.
                    Me.CanScanFromTray = Me.DetectedScanTray()

                    ' Set the global default scanning properties
                    Me.ScanFromFeederSelected = Me.CanScanFromFeeder
                    ' Feeder and duplex are selected by default whenever they were detected, so a
                    ' device with both starts in feeder duplex mode. Scan still sends cameras to
                    ' the tray.
                    Me.ScanDuplexSelected = Me.CanScanDuplex

                    Return Scanning.TwainManager.TwainResult.Success

                Else

                    ' When the source cannot be opened, the Can and Selected properties keep
                    ' whatever values they had before.
                    Return Scanning.TwainManager.TwainResult.DeviceOffline

                End If

            Catch Ex As Exception

                ' Return the excetion message
                Me.LastExceptionMessage = Ex.Message

                ' Shutdown
                Return Scanning.TwainManager.TwainResult.Failure

            Finally

                ' This detection routine runs through a closeable twain source, so no matter what
                ' shutdown the Source Manager afterward.
                Me.SetDeviceState(Scanning.TwainManager.TwainDeviceState.ManagerNotLoaded)

            End Try

        End Function

#End Region

#Region " IDisposable Support "

        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' A second Dispose does nothing. ExitProcess runs only from an explicit Dispose, never
            ' from finalization.
            If Not Me.disposedValue Then
                If disposing Then

                    ' Live cycle of the scanning device is an open and close process
                    Me.ExitProcess()
                End If

            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class

End Namespace
