' Backs a dialog that edits one stored FTP or file-share connection record: host, port,
' credentials, security type, and input and output directories. A constructor chooses which
' FtpConfig record to load (from a batch group, a supplier ID, a given object or a default type),
' and every connection property then reads and writes straight through that one shared object.
' Change notifications go to a handler that re-checks the named field and updates the error
' summary flag. OK runs Validate across all fields, saves the record and raises SaveComplete. Test
' tries a live connection with the current values and turns failures into readable text, and
' Cancel asks for confirmation when there are unsaved edits.
Imports System.Windows.Input
Imports Microsoft.VisualBasic.FileIO
Imports System.IO
Imports System.IO.Path
Imports System.Linq
Imports Tormevo.Utility.Contracts

Imports Tormevo.Framework.Utility.DirectoryUtilities
Imports System.Management
Imports Tormevo.Framework.Network
Imports Tormevo.Framework.Network.FileTransfer
''' <summary>
''' Relies on members that are not declared in this class and come through ViewModelBase:
''' RaisePropertyChanged, the validation error list and summary flag, PageIsDirty, PageIsReadOnly
''' and ShowMessageBox.
''' </summary>
Public Class BatchFileProcessConfig
    Inherits ViewModelBase

    Private m_ShowPopup As Boolean = False
    ''' <summary>
    ''' Model record that every connection property reads and writes through. When it is Nothing,
    ''' getters fall back to Nothing (0 for Integer and enum types) and setters silently ignore the
    ''' value.
    ''' </summary>
    Private m_Config As Tormevo.Model.FtpConfig

    ''' <summary>
    ''' Raised only by OnOK, after validation passes and the config has been saved, so listeners
    ''' never see it for an invalid or cancelled edit.
    ''' </summary>
    Public Event SaveComplete()
    Private m_OutputDirectory As String
    Private m_InputDirectory As String

    Public ReadOnly Property FtpConfigModel As Tormevo.Model.FtpConfig
        Get
            Return m_Config
        End Get
    End Property

    ''' <summary>
    ''' The setter skips both the write and the notification when the value is unchanged, so the
    ''' validation handler does not re-run on no-op assignments; the other config-backed setters
    ''' follow the same pattern.
    ''' </summary>
    Public Property FtpHostUrl() As String
        Get
            If m_Config IsNot Nothing Then
                Return m_Config.FTPHost
            End If
            Return Nothing
        End Get
        Set(ByVal value As String)
            If m_Config IsNot Nothing AndAlso Not Object.Equals(m_Config.FTPHost, value) Then
                m_Config.FTPHost = value
                Me.RaisePropertyChanged("FtpHostUrl")
            End If
        End Set
    End Property

    Public Property Port() As Integer
        Get
            If m_Config IsNot Nothing Then
                Return m_Config.Port
            End If
            ' Nothing converts to 0 for Integer, so an absent config reads as port 0, which the
            ' range check in the PropertyChanged handler reports as invalid.
            Return Nothing
        End Get
        Set(ByVal value As Integer)
            If m_Config IsNot Nothing AndAlso Not Object.Equals(m_Config.Port, value) Then
                m_Config.Port = value
                Me.RaisePropertyChanged("Port")
            End If
        End Set
    End Property

    Public Property UserName() As String
        Get
            If m_Config IsNot Nothing Then
                Return m_Config.UserName
            End If
            Return Nothing
        End Get
        Set(ByVal value As String)
            If m_Config IsNot Nothing AndAlso Not Object.Equals(m_Config.UserName, value) Then
                m_Config.UserName = value
                Me.RaisePropertyChanged("UserName")
            End If
        End Set
    End Property

    Public Property Password() As String
        Get
            If m_Config IsNot Nothing Then
                Return m_Config.Password
            End If
            Return Nothing
        End Get
        Set(ByVal value As String)
            If m_Config IsNot Nothing AndAlso Not Object.Equals(m_Config.Password, value) Then
                m_Config.Password = value
                ' IsPasswordRequired is derived from Password, so both names are raised together
                ' to keep bindings on the required state current.
                Me.RaisePropertyChanged("Password", "IsPasswordRequired")
            End If
        End Set
    End Property

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            ' Unlike the config-backed properties, there is no equality check here, so every
            ' assignment raises a notification, even when the value is the same.
            m_ShowPopup = value
            Me.RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public ReadOnly Property TestCommand() As ICommand
        Get
            ' A new RelayCommand is built on every read of the property. All three commands are
            ' created with only an execute delegate.
            Return New RelayCommand(AddressOf Me.OnTest)
        End Get
    End Property

    Public ReadOnly Property OKCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf Me.OnOK)
        End Get
    End Property
    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf Me.OnCancel)
        End Get
    End Property

    Public Property OutputDirectory As String
        Get
            Return If(m_Config IsNot Nothing, m_Config.OutputDirectory, Nothing)
        End Get
        Set(value As String)
            If m_Config IsNot Nothing AndAlso Not Object.Equals(m_Config.OutputDirectory, value) Then
                m_Config.OutputDirectory = value
                Me.RaisePropertyChanged("OutputDirectory")
            End If
        End Set
    End Property

    Public Property InputDirectory As String
        Get
            Return If(m_Config IsNot Nothing, m_Config.InputDirectory, Nothing)
        End Get
        Set(value As String)
            If m_Config IsNot Nothing AndAlso Not Object.Equals(m_Config.InputDirectory, value) Then
                m_Config.InputDirectory = value
                Me.RaisePropertyChanged("InputDirectory")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Plain stored value with no change notification. The batch-group constructor sets it before
    ''' its Select so that the FormulaImport branch can read it.
    ''' </summary>
    Public Property FormulaSupplierID() As Integer
        Get
            Return m_FormulaSupplierID
        End Get
        Set(value As Integer)
            m_FormulaSupplierID = value
        End Set
    End Property
    Private m_FormulaSupplierID As Integer

    Public ReadOnly Property IsPasswordRequired() As Boolean
        Get
            ' True only when the typed Password is blank, a config exists, and its PasswordE is
            ' Nothing or empty. A populated PasswordE therefore lets an empty Password pass
            ' validation; for example, Password "" with a non-empty PasswordE gives False.
            Return String.IsNullOrWhiteSpace(Me.Password) AndAlso m_Config IsNot Nothing AndAlso (m_Config.PasswordE Is Nothing OrElse m_Config.PasswordE.Length = 0)
        End Get
    End Property

    Public Property TestResponse() As String
        Get
            Return Me._TestResponse
        End Get
        Protected Set(ByVal value As String)
            Me._TestResponse = value
            Me.RaisePropertyChanged("TestResponse")
        End Set
    End Property
    Private _TestResponse As String

    ''' <summary>
    ''' Auto-property with no change notification; every constructor sets it to False.
    ''' </summary>
    Property IsTestButtonVisible() As Boolean

    Public Property FtpSecurityType() As FtpModule.FtpSecurityOptions
        Get
            ' Like the other config properties, this getter and setter allow m_Config to be
            ' Nothing.
            If m_Config IsNot Nothing Then
                ' The stored SecurityType is cast to the enum. Without a config, the getter
                ' returns the enum's zero value.
                Return CType(m_Config.SecurityType, FtpModule.FtpSecurityOptions)
            End If
            Return Nothing
        End Get
        Set(value As FtpModule.FtpSecurityOptions)
            If m_Config IsNot Nothing Then
                ' This setter raises no PropertyChanged, so the validation handler does not run
                ' for a security type change.
                m_Config.SecurityType = value
            End If
        End Set
    End Property


    ''' <summary>
    ''' These three booleans expose the single FtpSecurityType as mutually exclusive options, which
    ''' suits radio buttons: each one reads True only for its own value.
    ''' </summary>
    Public Property FtpSecurityTypeNone() As Boolean
        Get
            Return GetFtpSecurityValue(FtpModule.FtpSecurityOptions.None)
        End Get
        Set(value As Boolean)
            SetFtpSecurityValue(FtpModule.FtpSecurityOptions.None, value)
        End Set
    End Property

    Public Property FtpSecurityTypeSSL() As Boolean
        Get
            Return GetFtpSecurityValue(FtpModule.FtpSecurityOptions.SSL)
        End Get
        Set(value As Boolean)
            SetFtpSecurityValue(FtpModule.FtpSecurityOptions.SSL, value)
        End Set
    End Property

    Public Property FtpSecurityTypeSSH() As Boolean
        Get
            Return GetFtpSecurityValue(FtpModule.FtpSecurityOptions.SSH)
        End Get
        Set(value As Boolean)
            SetFtpSecurityValue(FtpModule.FtpSecurityOptions.SSH, value)
        End Set
    End Property

    ''' <summary>
    ''' Reports whether an option is the current FtpSecurityType. An enum value outside the three
    ''' cases matches no Case, so the function returns False, Boolean's default.
    ''' </summary>
    Private Function GetFtpSecurityValue(ByVal type As FtpModule.FtpSecurityOptions) As Boolean
        Select Case type
            Case FtpModule.FtpSecurityOptions.None
                Return FtpSecurityType = FtpModule.FtpSecurityOptions.None
            Case FtpModule.FtpSecurityOptions.SSL
                Return FtpSecurityType = FtpModule.FtpSecurityOptions.SSL
            Case FtpModule.FtpSecurityOptions.SSH
                Return FtpSecurityType = FtpModule.FtpSecurityOptions.SSH
        End Select
    End Function

    Private Sub SetFtpSecurityValue(ByVal type As FtpModule.FtpSecurityOptions, ByVal value As Boolean)
        ' Only a True assignment changes the type. Setting an option to False is ignored, so
        ' clearing one radio button never leaves the type unset.
        If value = True Then
            Me.FtpSecurityType = type
        End If
    End Sub

    Public Sub New()
        IsTestButtonVisible = False
        ' Loads the FileShareInput record directly. Unlike setConfig, this constructor creates no
        ' new FtpConfig when the lookup returns Nothing.
        m_Config = Model.FtpConfig.GetFtpConfig(Model.Lookup.FtpConfigTypes.FileShareInput)
    End Sub

    Public Sub New(ByVal Config As Model.FtpConfig)
        IsTestButtonVisible = False
        ' The caller's object is kept by reference, so edits made through the properties and the
        ' ID assigned in OnOK land on that same object.
        m_Config = Config
    End Sub

    Private Sub setConfig(ByVal requestedType As Model.Lookup.FtpConfigTypes, Optional ByVal defaultType As Model.Lookup.FtpConfigTypes = Nothing)
        ' defaultType equals Nothing both when it is omitted and when it holds the enum's zero
        ' value; in either case, the fallback record gets the requested type.
        If defaultType = Nothing Then defaultType = requestedType
        m_Config = Model.FtpConfig.GetFtpConfig(requestedType)
        ' If no stored config exists for the type, a fresh FtpConfig tagged with defaultType is
        ' used, so the properties have an object to edit and OnOK can save it.
        If IsNothing(m_Config) Then
            m_Config = New Model.FtpConfig
            m_Config.FtpConfigTypeID = defaultType
        End If
    End Sub

    Public Sub New(ByVal batchGroup As Model.Lookup.BatchGroups, Optional ByVal supplierID As Integer = 0)
        IsTestButtonVisible = False
        FormulaSupplierID = supplierID

        ' Maps the batch group to the FtpConfigTypes record it edits. Several groups share one
        ' record, so saving here changes the settings seen by every group mapped to it.
        Select Case batchGroup
            Case Model.Lookup.BatchGroups.EMRBilling, Model.Lookup.BatchGroups.ENMBilling, Model.Lookup.BatchGroups.ENMForms,
                 Model.Lookup.BatchGroups.PatientExport
                setConfig(Model.Lookup.FtpConfigTypes.FileShareInput)
            Case Model.Lookup.BatchGroups.ENMAccounting, Model.Lookup.BatchGroups.Lawson, Model.Lookup.BatchGroups.PaymentList, Model.Lookup.BatchGroups.PPP, Model.Lookup.BatchGroups.ACH,
                 Model.Lookup.BatchGroups.DraftZeroTransmittalStatement, Model.Lookup.BatchGroups.ENMZeroTransmittalStatement, Model.Lookup.BatchGroups.PPOTransmittalStatement,
                 Model.Lookup.BatchGroups.Akido, Model.Lookup.BatchGroups.EasterSeals, Model.Lookup.BatchGroups.InsuranceRefund
                setConfig(Model.Lookup.FtpConfigTypes.FileShareOutput)
            Case Model.Lookup.BatchGroups.EasterSealsInvoice, Model.Lookup.BatchGroups.NovitasRobohonInvoice, Model.Lookup.BatchGroups.NovitasRobohonAcknowledgement
                ' Maps to the same output record as the case above.
                setConfig(Model.Lookup.FtpConfigTypes.FileShareOutput)
            Case Model.Lookup.BatchGroups.Novitas, Model.Lookup.BatchGroups.NovitasCDA
                setConfig(Model.Lookup.FtpConfigTypes.NovitasFTP)
            Case Model.Lookup.BatchGroups.EMRZeroAmountStatement
                setConfig(Model.Lookup.FtpConfigTypes.EMRZeroAmountStatement)
            Case Model.Lookup.BatchGroups.Emmitt
                setConfig(Model.Lookup.FtpConfigTypes.EmittRoboson)
            Case Model.Lookup.BatchGroups.AMBCFirstData
                setConfig(Model.Lookup.FtpConfigTypes.AMBCFirstDataOutput)
            Case Model.Lookup.BatchGroups.MDPDFPP
                setConfig(Model.Lookup.FtpConfigTypes.MDPDFPPOutput)
            Case Model.Lookup.BatchGroups.OptumHealthEDI
                setConfig(Model.Lookup.FtpConfigTypes.OptumEDIOutput)
            Case Model.Lookup.BatchGroups.MedimpactEDI, Model.Lookup.BatchGroups.MedimpactEDIResponse
                setConfig(Model.Lookup.FtpConfigTypes.MedImpactEDI)
            Case Model.Lookup.BatchGroups.AvelisEDI
                setConfig(Model.Lookup.FtpConfigTypes.Avelis)
            Case Model.Lookup.BatchGroups.FormulaImport
                ' With a supplier ID, the record is looked up per supplier; for example,
                ' supplierID 7 loads that supplier's config, while the default 0 takes the Else
                ' branch and loads the shared record by type.
                If FormulaSupplierID > 0 Then
                    m_Config = Model.FtpConfig.GetFtpConfigByFormulaSupplierID(FormulaSupplierID)
                    If IsNothing(m_Config) Then
                        m_Config = New Model.FtpConfig
                        ' A missing supplier record gets the same config type that the no-supplier
                        ' branch uses.
                        m_Config.FtpConfigTypeID = Model.Lookup.FtpConfigTypes.LeaderDrugsOutput

                    End If

                Else
                    setConfig(Model.Lookup.FtpConfigTypes.LeaderDrugsOutput)
                End If


            Case Model.Lookup.BatchGroups.NovitasSFTPCDA
                setConfig(Model.Lookup.FtpConfigTypes.NovitasSFTP)
            Case Else
                ' Any unlisted group falls back to the FileShareInput record, which is also the
                ' parameterless constructor's choice.
                setConfig(Model.Lookup.FtpConfigTypes.FileShareInput)
        End Select


    End Sub

    ''' <summary>
    ''' Uses the same lookup-or-create logic as setConfig, but returns the record instead of
    ''' assigning m_Config; the function name serves as the result variable.
    ''' </summary>
    Private Function GetFTPConfig(CT As Model.Lookup.FtpConfigTypes) As Model.FtpConfig



        GetFTPConfig = Model.FtpConfig.GetFtpConfig(CT)

        If GetFTPConfig Is Nothing Then
            GetFTPConfig = New Model.FtpConfig
            GetFTPConfig.FtpConfigTypeID = CT
        End If

    End Function

    Private Sub BatchFileProcessConfig_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles Me.PropertyChanged
        ' Errors for the changed property are cleared first, so repeated checks replace its
        ' messages rather than accumulate them.
        Me.ClearValidationErrors(e.PropertyName)
        Select Case e.PropertyName
            Case "FtpHostUrl"
                If String.IsNullOrWhiteSpace(FtpHostUrl) Then Me.AddValidationError("FtpHostUrl", StringTable.BatchFileProcessConfig.FTPHostURLRequired, MessageType.Erratum)
                ' The summary flag reflects the total error count across all properties, not just
                ' this one.
                Me.ShowValidationErrorSummaryPopup = Me.ValidationErrors.Count > 0
            Case "Port"
                ' Valid TCP ports are 1 to 65535; for example, 0 (also what a missing config reads
                ' as) or 70000 adds an error.
                If Port < 1 OrElse Port > 65535 Then Me.AddValidationError("Port", String.Format(StringTable.BatchFileProcessConfig.PortRequired, 1, 65535), MessageType.Erratum)
                Me.ShowValidationErrorSummaryPopup = Me.ValidationErrors.Count > 0
            Case "UserName"
                If String.IsNullOrWhiteSpace(UserName) Then Me.AddValidationError("UserName", StringTable.BatchFileProcessConfig.UserIDRequired, MessageType.Erratum)
                Me.ShowValidationErrorSummaryPopup = Me.ValidationErrors.Count > 0
            Case "Password"
                ' Because this goes through IsPasswordRequired, a blank password passes when the
                ' record already holds a non-empty PasswordE.
                If IsPasswordRequired Then Me.AddValidationError("Password", StringTable.BatchFileProcessConfig.PasswordRequired, MessageType.Erratum)
                Me.ShowValidationErrorSummaryPopup = Me.ValidationErrors.Count > 0
            Case "InputDirectory"
                If String.IsNullOrWhiteSpace(InputDirectory) Then
                    Me.AddValidationError("InputDirectory",
                                          StringTable.BatchFileProcessConfig.IncomingDirectoryRequired,
                                          MessageType.Erratum)
                End If
                Me.ShowValidationErrorSummaryPopup = Me.ValidationErrors.Count > 0
            Case "OutputDirectory"
                If String.IsNullOrWhiteSpace(OutputDirectory) Then
                    Me.AddValidationError("OutputDirectory",
                                          StringTable.BatchFileProcessConfig.OutgoingDirectoryRequired,
                                          MessageType.Erratum)
                End If
                Me.ShowValidationErrorSummaryPopup = Me.ValidationErrors.Count > 0
        End Select
    End Sub

    Public Function Validate() As Boolean
        ' Raising notifications for all six fields re-runs each check in the PropertyChanged
        ' handler, so fields the user never touched are validated too.
        Me.RaisePropertyChanged("FtpHostUrl", "Port", "UserName", "Password", "InputDirectory", "OutputDirectory")
        ' After the last check, the summary flag reflects every recorded error; for example, a
        ' blank user name alone gives a count of 1, sets the flag True and makes Validate return
        ' False.
        Return Not Me.ShowValidationErrorSummaryPopup
    End Function

    Private Sub OnOK(ByVal o As Object)
        If Validate() Then
            ' The value returned by Save is stored as the record's ID before the popup closes.
            m_Config.ID = m_Config.Save()
            ShowPopup = False
            Me.TestResponse = ""
            RaiseEvent SaveComplete()
        End If
    End Sub

    Private Sub OnTest(ByVal o As Object)
        Try
            ' Set before the call and overwritten by the outcome on every path.
            Me.TestResponse = "testing..."
            ' Tests the values currently held in m_Config, including unsaved edits, rather than
            ' the stored record.
            Tormevo.Framework.Network.FTP.TestConnection(m_Config.FTPHost, m_Config.Port, m_Config.UserName, m_Config.Password, m_Config.InputDirectory, m_Config.OutputDirectory)
            Me.TestResponse = "Test Succeeded!"
        Catch e As Framework.FtpException
            ' FtpException messages are shown as they are, without the "Test Failed: " prefix.
            Me.TestResponse = e.Message
        Catch e As Exception
            Me.TestResponse = "Test Failed: "
            ' Prefers the inner exception's message when there is one, otherwise uses the outer
            ' exception.
            Dim inner As Exception = If(e.InnerException, e)
            ' Only the text before the first comma, and then before the first period, is matched,
            ' lowercased. For example, "Hostname is invalid. Check settings, retry" becomes
            ' "hostname is invalid" and selects the first case.
            Select Case inner.Message.Split(",").First.Split(".").First.ToLower
                Case "hostname is invalid"
                    Me.TestResponse += String.Format("HOST name, '{0}' invalid.", m_Config.FTPHost)
                Case "authentication was partially successful"
                    Me.TestResponse += String.Format("CREDENTIALS, ({0}/{1}), invalid.", m_Config.UserName, m_Config.Password)
                Case "the remote directory"
                    ' Takes the text between the first and second single quotes; for example, "The
                    ' remote directory 'in' was not found" yields in.
                    Dim dir As String = (inner.Message.Split("'"))(1)

                    Me.TestResponse += String.Format("DIRECTORY name, '{0}', does not exist.", dir)
                Case "port"
                    Me.TestResponse += String.Format("PORT number, '{0}', is incorrect.", m_Config.Port)
                Case Else
                    ' Unrecognised messages are appended unchanged after the prefix.
                    Me.TestResponse += inner.Message
            End Select
        End Try
    End Sub

    Private Sub OnCancel(ByVal o As Object)
        ' Confirmation is asked for only when there are unsaved edits the user was allowed to
        ' make; OnCancelConfirmation handles the answer.
        If Me.PageIsDirty AndAlso Not Me.PageIsReadOnly Then
            Me.ShowMessageBox(StringTable.GeneralCancelMessage,
                              "Confirm Save",
                              MessageBoxButton.YesNoCancel,
                              MessageBoxImage.Question,
                              AddressOf OnCancelConfirmation,
                              False)
        Else
            ' With no pending edits, a simulated No result closes the popup through the same path
            ' as a confirmed discard.
            OnCancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If
        ' Cleared on every cancel, whichever branch was taken.
        Me.TestResponse = ""

    End Sub

    Private Sub OnCancelConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        ' No closes the popup without saving, but edits already written into m_Config stay on that
        ' object, because the properties write straight through to it.
        If e.Result = MessageBoxResult.No Then
            ShowPopup = False
        ElseIf e.Result = MessageBoxResult.Yes Then
            ' Yes saves through OnOK, which closes the popup only if validation passes. Cancel
            ' matches neither branch and leaves the popup open.
            OnOK(Nothing)
        End If
    End Sub

End Class
