' Exposes the scanning library's functions as ordinary methods by forwarding each call through
' CallFunction, which is inherited from InterProcessCommunicatorBase. Each wrapper turns its
' FunctionCalls member into a string with System.Enum.GetName and passes that name along with its
' own arguments in declaration order. It then reads its result from the first element of the
' returned array. Mgr also copies a second element back into its ByRef buffer, and DIB_GetAsFormat
' checks the reply's type before using it. The only state this class keeps is the DIB_XResolution
' value, which is held locally and never forwarded.
Imports System.IO
Imports Tormevo.Framework

Namespace Scanning
    ''' <summary>
    ''' This class is used to communicate with the CR.Twain.Console.exe process so that 
    ''' the functions of IPhXTwainDll can be called from a 64 bit application.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class TwainInterProcessCommunicator : Inherits InterProcessCommunicatorBase
        ''' <summary>
        ''' Path and Args go straight to the base constructor; this class adds no setup of its own.
        ''' </summary>
        Public Sub New(ByVal Path As String, ByVal Args As String)
            MyBase.New(Path, Args)
        End Sub

        ' The FunctionCalls enumeration contains the names of the methods contained within
        ' IPhXTwainDll.dll.
        Public Enum FunctionCalls
            ''' <summary>
            ''' Only the member names matter, because each wrapper sends System.Enum.GetName of its
            ''' member. Renaming a member changes the string sent: renaming Acquire to AcquireImage
            ''' would send "AcquireImage". Reordering members changes nothing that is sent. Each
            ''' member here has exactly one wrapper method below.
            ''' </summary>
            AbortAllPendingXfers
            Acquire
            CloseSource
            CloseSourceManager
            DIB_Free
            DIB_GetAsFormat
            DisableParent
            DisableSource
            EnableSource
            EnableDuplex
            EndMultipageFile
            EndXfer
            GetDuplexSupport
            IsCapAvailable
            IsDone
            IsFeederLoaded
            LastErrorCode
            LoadSourceManager
            LogFile
            Mgr
            OpenSource
            OpenSourceManager
            ReportLastError
            Reset
            SelectFeeder
            SetApplicationKey
            SetAppTitle
            SetAutoBright
            SetAutoCrop
            SetAutoDeskew
            SetAutoFeed
            SetAutoScan
            SetBitDepth
            SetCapBool
            SetHideUI
            SetIndicators
            SetJpegQuality
            SetLightPath
            SetLogFolder
            SetMultiTransfer
            SetPaperSize
            SetPixelType
            SetResolution
            SetUnits
            SetWindowPosition
            SetXferCount
            Shutdown
            State
            SuppressErrorMessages
            UniversalLicense
            UnloadSourceManager
        End Enum

        ''' <summary>
        ''' A single value shared by every handle. The indexer below ignores hDIB, so after
        ''' DIB_XResolution(h1) = 300, reading DIB_XResolution(h2) also gives 300.
        ''' </summary>
        Private _dIB_XResolution As Double

        ''' <summary>
        ''' This property mirrors the one in IPhXTwainDll.dll.  It must be implemented
        ''' since the object variable must be access directly but this indexer behaves 
        ''' differently than a standared indexer.
        ''' </summary>
        ''' <param name="hDIB"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Default Public Property DIB_XResolution(ByVal hDIB As IntPtr) As Double
            Get
                ' Nothing is sent through CallFunction here; the getter returns whatever was last
                ' set, or 0 if it was never set.
                Return _dIB_XResolution
            End Get
            Set(ByVal value As Double)
                _dIB_XResolution = value
            End Set
        End Property

#Region " TWAIN implementation"
#Region " External Methods exported by the C Dll"
        '========================================================================
        ' Any external methods declared in C Dll should be converted to public
        ' methods here. The first parameter  in each method will always marshal
        ' the name of the method to be called in the target Dll. Remaining parameters
        ' are passed to the Twain32.dll, or IPhXTwainDll.Dll.
        '      Note when calling from C# ( .Net 3.5 )
        ' you can pass NULL for a void * param by passing an out param initialized to zero..
        ' e.g. Call Mgr( [nDG,] nDAT, nMSG, Out nNull )  where nNull is declared int nNull = 0;
        '========================================================================

        Public Function AbortAllPendingXfers() As Boolean
            ' Takes no arguments. CType on rets(0) converts whatever the reply holds, so a boxed
            ' Integer 1 would come back as True and 0 as False. A Nothing reply array throws a
            ' NullReferenceException, and an empty one an IndexOutOfRangeException, before any
            ' conversion.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.AbortAllPendingXfers))
            Return CType(rets(0), Boolean)
        End Function

        Public Function Acquire() As Integer
            ' The Integer result comes from CType on the first reply element, so a boxed Double of
            ' 2.5 would become 2 by VB's banker's rounding; the meaning of the number isn't
            ' checked here.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.Acquire))
            Return CType(rets(0), Integer)
        End Function

        Public Function CloseSource() As Boolean
            ' Forwarded by name alone; if the reply's first element can't be converted to Boolean,
            ' CType raises an InvalidCastException at the return.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.CloseSource))
            Return CType(rets(0), Boolean)
        End Function

        Public Function CloseSourceManager() As Boolean
            ' Sent with no arguments; the Boolean result is whatever the reply's first element
            ' converts to, e.g. the string "False" gives False.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.CloseSourceManager))
            Return CType(rets(0), Boolean)
        End Function

        Public Function DIB_Free(ByVal nIndex As Integer) As Integer
            ' nIndex is the only argument sent; the Integer result is taken from the first reply
            ' element.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.DIB_Free),
                                                nIndex)
            Return CType(rets(0), Integer)
        End Function

        Public Function DIB_GetAsFormat(ByVal nIndex As Integer, ByVal nFormat As Integer) As Byte()
            ' Sends nIndex and then nFormat, in that order, as the function's two arguments.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.DIB_GetAsFormat),
                                                nIndex, nFormat)
            ' Unlike the other wrappers, this one checks the reply: a Nothing or empty array, or a
            ' first element that isn't a Byte array, yields Nothing instead of throwing.
            If (Not rets Is Nothing AndAlso rets.Length > 0 AndAlso TypeOf rets(0) Is Byte()) Then
                ' DirectCast is enough because the test above has already proved the element is a
                ' Byte array, so no conversion takes place.
                Return DirectCast(rets(0), Byte())
            End If
            Return Nothing
        End Function

        Public Function DisableParent(ByVal fYes As Boolean) As Boolean
            ' fYes is passed as the single argument, and the reply's first element is converted to
            ' the Boolean result.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.DisableParent),
                                                fYes)
            Return CType(rets(0), Boolean)
        End Function

        Public Function DisableSource() As Boolean
            ' Sends only the function name; a Nothing or empty reply throws at the return rather
            ' than yielding False.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.DisableSource))
            Return CType(rets(0), Boolean)
        End Function

        Public Function EnableSource() As Boolean
            ' Sends only the function name; the Boolean comes from CType on the first reply
            ' element.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.EnableSource))
            Return CType(rets(0), Boolean)
        End Function

        Public Function EnableDuplex(ByVal bYes As Boolean) As Boolean
            ' bYes is the only argument; the Boolean result is converted from the first reply
            ' element.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.EnableDuplex),
                                                bYes)
            Return CType(rets(0), Boolean)
        End Function

        Public Function EndMultipageFile() As Integer
            ' No arguments are sent; the Integer result is converted from the first reply element.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.EndMultipageFile))
            Return CType(rets(0), Integer)
        End Function

        Public Function EndXfer() As Boolean
            ' Sends only the function name; the reply's first element becomes the Boolean result.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.EndXfer))
            Return CType(rets(0), Boolean)
        End Function

        Public Function GetDuplexSupport() As Integer
            ' Returns an Integer, not a Boolean; the number is passed on unchanged in meaning from
            ' the first reply element.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.GetDuplexSupport))
            Return CType(rets(0), Integer)
        End Function

        Public Function IsCapAvailable(ByVal uCap As Integer) As Boolean
            ' uCap is sent as an Integer; the answer is read fresh on every call, since nothing is
            ' cached here.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.IsCapAvailable),
                                                uCap)
            Return CType(rets(0), Boolean)
        End Function

        Public Function IsDone() As Boolean
            ' Each call makes a new round trip through CallFunction; the Boolean comes from the
            ' first reply element.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.IsDone))
            Return CType(rets(0), Boolean)
        End Function

        Public Function IsFeederLoaded() As Boolean
            ' Sends no arguments; the result is the first reply element converted to Boolean.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.IsFeederLoaded))
            Return CType(rets(0), Boolean)
        End Function

        Public Function LastErrorCode() As Integer
            ' The Integer is fetched from the other side on every call rather than kept here, so
            ' it reflects whatever that side last recorded.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.LastErrorCode))
            Return CType(rets(0), Integer)
        End Function

        Public Function LoadSourceManager() As Boolean
            ' Sends only the function name; the Boolean result is converted from the first reply
            ' element.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.LoadSourceManager))
            Return CType(rets(0), Boolean)
        End Function

        Public Function LogFile(ByVal fLog As Integer) As Boolean
            ' fLog is sent as an Integer, not a Boolean, and the reply's first element becomes the
            ' Boolean result.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.LogFile),
                                                fLog)
            Return CType(rets(0), Boolean)
        End Function

        Public Function Mgr(ByVal DG As Integer, ByVal DAT As Integer, ByVal MSG As Integer, ByRef objData As Byte()) As Boolean
            ' DG, DAT, MSG and the current objData are sent in that order. The caller's variable
            ' is changed only by the copy-back below, never by the call itself.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.Mgr),
                                                DG, DAT, MSG, objData)
            ' The buffer is replaced only when the reply has a second element; with a single
            ' element, objData keeps what the caller passed. A Nothing reply skips this step but
            ' then throws at rets(0).
            If (Not rets Is Nothing AndAlso rets.Count > 1) Then
                ' DirectCast accepts a Byte array or Nothing in rets(1); any other type throws an
                ' InvalidCastException.
                objData = DirectCast(rets(1), Byte())
            End If
            Return CType(rets(0), Boolean)
        End Function

        Public Function OpenSource(ByVal sName As String) As Boolean
            ' sName is the only argument, sent as given; the Boolean result is converted from the
            ' first reply element.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.OpenSource),
                                                sName)
            Return CType(rets(0), Boolean)
        End Function

        Public Function OpenSourceManager() As Boolean
            ' Sends no arguments; the result is the first reply element converted to Boolean.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.OpenSourceManager))
            Return CType(rets(0), Boolean)
        End Function

        Public Function ReportLastError(ByVal msg As String) As Boolean
            ' msg is passed through unchanged; the Boolean result comes from the first reply
            ' element.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.ReportLastError),
                                                msg)
            Return CType(rets(0), Boolean)
        End Function

        Public Function Reset(ByVal uCap As Integer) As Boolean
            ' uCap is sent as an Integer; the reply's first element becomes the Boolean result.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.Reset),
                                                uCap)
            Return CType(rets(0), Boolean)
        End Function

        Public Function SelectFeeder(ByVal bYes As Boolean) As Boolean
            ' bYes is the single argument; the Boolean result is converted from the first reply
            ' element.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.SelectFeeder),
                                                bYes)
            Return CType(rets(0), Boolean)
        End Function

        Public Function SetApplicationKey(ByVal nKey As Integer) As Boolean
            ' nKey is sent as an Integer; the result is the first reply element converted to
            ' Boolean.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.SetApplicationKey),
                                                nKey)
            Return CType(rets(0), Boolean)
        End Function

        Public Function SetAppTitle(ByVal sAppTitle As String) As Boolean
            ' sAppTitle is passed on as given; the Boolean result comes from the first reply
            ' element.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.SetAppTitle),
                                                sAppTitle)
            Return CType(rets(0), Boolean)
        End Function

        Public Function SetAutoBright(ByVal bOK As Boolean) As Boolean
            ' bOK is the only argument; the Boolean result is converted from the first reply
            ' element.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.SetAutoBright),
                                                bOK)
            Return CType(rets(0), Boolean)
        End Function

        Public Function SetAutoCrop(ByVal nMode As Integer) As Boolean
            ' nMode is sent as an Integer and isn't range-checked here; the result comes from the
            ' first reply element.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.SetAutoCrop),
                                                nMode)
            Return CType(rets(0), Boolean)
        End Function

        Public Function SetAutoDeskew(ByVal nMode As Integer) As Boolean
            ' nMode is passed through unchecked, like SetAutoCrop's; the Boolean result is the
            ' converted first reply element.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.SetAutoDeskew),
                                                nMode)
            Return CType(rets(0), Boolean)
        End Function

        Public Function SetAutoFeed(ByVal bYes As Boolean) As Boolean
            ' bYes is the single argument; the Boolean result is converted from the first reply
            ' element.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.SetAutoFeed),
                                                bYes)
            Return CType(rets(0), Boolean)
        End Function

        Public Function SetAutoScan(ByVal bYes As Boolean) As Boolean
            ' bYes is passed through; the Boolean result comes from CType on the first reply
            ' element.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.SetAutoScan),
                                                bYes)
            Return CType(rets(0), Boolean)
        End Function

        Public Function SetBitDepth(ByVal nBits As Integer) As Boolean
            ' nBits is sent as an Integer with no validation here; the reply's first element
            ' becomes the result.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.SetBitDepth),
                                                nBits)
            Return CType(rets(0), Boolean)
        End Function

        Public Function SetCapBool(ByVal cap As Integer, ByVal bValue As Boolean) As Boolean
            ' cap comes before bValue in the argument list, so swapping them would send the
            ' Boolean where the Integer is expected.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.SetCapBool),
                                                cap, bValue)
            Return CType(rets(0), Boolean)
        End Function

        Public Function SetHideUI(ByVal bHide As Boolean) As Boolean
            ' bHide is the only argument; the Boolean result is converted from the first reply
            ' element.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.SetHideUI),
                                                bHide)
            Return CType(rets(0), Boolean)
        End Function

        Public Function SetIndicators(ByVal bVisible As Boolean) As Boolean
            ' bVisible is passed through; the Boolean result comes from the first reply element.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.SetIndicators),
                                                bVisible)
            Return CType(rets(0), Boolean)
        End Function

        Public Function SetJpegQuality(ByVal nQ As Integer) As Boolean
            ' nQ is sent as an Integer and isn't checked against any range here; the result is the
            ' converted first reply element.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.SetJpegQuality),
                                                nQ)
            Return CType(rets(0), Boolean)
        End Function

        Public Function SetLightPath(ByVal bTransmissive As Boolean) As Boolean
            ' bTransmissive is the single argument; the Boolean result comes from the first reply
            ' element.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.SetLightPath),
                                                bTransmissive)
            Return CType(rets(0), Boolean)
        End Function

        Public Function SetLogFolder(ByVal sFileName As String) As Boolean
            ' sFileName is passed unchanged as the function's only argument; the Boolean result is
            ' converted from the first reply element.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.SetLogFolder),
                                                sFileName)
            Return CType(rets(0), Boolean)
        End Function

        Public Function SetMultiTransfer(ByVal bYes As Boolean) As Boolean
            ' bYes is the only argument; the result is the first reply element converted to
            ' Boolean.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.SetMultiTransfer),
                                                bYes)
            Return CType(rets(0), Boolean)
        End Function

        Public Function SetPaperSize(ByVal nPaper As Integer) As Boolean
            ' nPaper is sent as an Integer; the Boolean result comes from the first reply element.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.SetPaperSize),
                                                nPaper)
            Return CType(rets(0), Boolean)
        End Function

        Public Function SetPixelType(ByVal nPixType As Integer) As Boolean
            ' nPixType is passed through as an Integer; the reply's first element becomes the
            ' result.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.SetPixelType),
                                                nPixType)
            Return CType(rets(0), Boolean)
        End Function

        Public Function SetResolution(ByVal dRes As Double) As Boolean
            ' dRes is sent as a Double; this call does not change the locally held DIB_XResolution
            ' value.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.SetResolution),
                                                dRes)
            Return CType(rets(0), Boolean)
        End Function

        Public Function SetUnits(ByVal nUnits As Integer) As Boolean
            ' nUnits is sent as an Integer; the Boolean result is converted from the first reply
            ' element.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.SetUnits),
                                                nUnits)
            Return CType(rets(0), Boolean)
        End Function

        Public Function SetWindowPosition(ByVal Left As Integer, ByVal Top As Integer, ByVal Width As Integer, ByVal Height As Integer) As Boolean
            ' The four values go in the order Left, Top, Width, Height, which is the argument
            ' order the named function receives.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.SetWindowPosition),
                                                Left, Top, Width, Height)
            Return CType(rets(0), Boolean)
        End Function

        Public Function SetXferCount(ByVal nXfers As Integer) As Boolean
            ' nXfers is sent as an Integer; the result is the first reply element converted to
            ' Boolean.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.SetXferCount),
                                                nXfers)
            Return CType(rets(0), Boolean)
        End Function

        Public Function Shutdown() As Boolean
            ' Sends only the function name; the Boolean result comes from the first reply element.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.Shutdown))
            Return CType(rets(0), Boolean)
        End Function

        Public Function State() As Integer
            ' Each call fetches the number anew; it is converted to Integer from the first reply
            ' element.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.State))
            Return CType(rets(0), Integer)
        End Function

        Public Function SuppressErrorMessages(ByVal bYes As Boolean) As Boolean
            ' bYes is the single argument; the Boolean result is converted from the first reply
            ' element.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.SuppressErrorMessages),
                                                bYes)
            Return CType(rets(0), Boolean)
        End Function

        Public Function UniversalLicense(ByVal sLicensee As String, ByVal nKey As Integer) As Boolean
            ' sLicensee and then nKey are sent, in that order, as the two arguments; the Boolean
            ' result comes from the first reply element.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.UniversalLicense),
                                                sLicensee, nKey)
            Return CType(rets(0), Boolean)
        End Function

        Public Function UnloadSourceManager() As Boolean
            ' Sends only the function name; the result is the first reply element converted to
            ' Boolean.
            Dim rets() As Object = CallFunction(System.Enum.GetName(GetType(FunctionCalls),
                                                                    FunctionCalls.UnloadSourceManager))
            Return CType(rets(0), Boolean)
        End Function
#End Region

#End Region
    End Class
End Namespace
