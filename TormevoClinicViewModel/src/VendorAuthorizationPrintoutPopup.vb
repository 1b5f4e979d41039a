' A popup view model that lets the user choose one of a vendor's past, present or future
' authorizations and then print it. The constructor stores the vendor ID and passes this object to
' a query that fills the three sets of authorization properties. The three Selected booleans,
' which are radio buttons, all route through SelectedAuthorizationPrintout, and that property
' copies the matching period's ID into SelectedVendorAuthorizationID. On close, the selection is
' validated before anything happens, and the print work then runs as an asynchronous task that
' previews a PDF flow document. Loading indicators are shown and hidden around both the data load
' and the printout.
Imports System.ComponentModel
Imports Tormevo.Model


Public Class VendorAuthorizationPrintoutPopup

    Inherits PopupBase

    Implements VendorAuthorizationPrintoutInterface

#Region " Constructors "

    ''' <summary>The authorizations of the current vendor (the page opened by name).</summary>
    Public Sub New()
        ' The explicit CType(Nothing, Integer?) makes the If operator return Integer?. Without it,
        ' If(cond, Nothing, ID) would be typed as Integer, and a missing current vendor would
        ' become vendor 0 instead of Nothing.
        Me.New(If(VendorShell.CurrentVendor Is Nothing, CType(Nothing, Integer?), VendorShell.CurrentVendor.ID))
    End Sub

    Public Sub New(VendorID As Integer?)

        MyBase.New()

        ' Sizes are passed as strings, and the limits in these comments are not enforced here.
        ControlWidth = "250" ' width for popup - should be less than 700
        ControlHeight = "100" ' height for popup - should be less than 400
        ' VendorID must be assigned before LoadData, because the query reads it to decide which
        ' vendor's authorizations to fetch.
        Me.VendorID = VendorID

        ' Data loads synchronously inside the constructor, so the popup is already filled when
        ' construction returns.
        LoadData()

    End Sub

#End Region

#Region " Labels and ToolTips - Not affected by Active Language "

    ''' <summary>
    ''' Each getter reads the string table every time it is called, and nothing is cached in this
    ''' class.
    ''' </summary>
    Public ReadOnly Property Title As String
        Get
            Return StringTable.VendorAuthorizationPrintoutPopup.Title
        End Get
    End Property
    Public ReadOnly Property AuthorizationGroupLabel As String
        Get
            Return StringTable.VendorAuthorizationPrintoutPopup.AuthorizationGroupLabel
        End Get
    End Property
    Public ReadOnly Property FutureLabel As String
        Get
            Return StringTable.VendorAuthorizationPrintoutPopup.FutureLabel
        End Get
    End Property
    Public ReadOnly Property FutureToolTip As String
        Get
            Return StringTable.VendorAuthorizationPrintoutPopup.FutureToolTip
        End Get
    End Property
    Public ReadOnly Property PresentLabel As String
        Get
            Return StringTable.VendorAuthorizationPrintoutPopup.PresentLabel
        End Get
    End Property
    Public ReadOnly Property PresentToolTip As String
        Get
            Return StringTable.VendorAuthorizationPrintoutPopup.PresentToolTip
        End Get
    End Property
    Public ReadOnly Property PastLabel As String
        Get
            Return StringTable.VendorAuthorizationPrintoutPopup.PastLabel
        End Get
    End Property
    Public ReadOnly Property PastToolTip As String
        Get
            Return StringTable.VendorAuthorizationPrintoutPopup.PastToolTip
        End Get
    End Property
    Public ReadOnly Property SaveButtonLabel As String
        Get
            Return StringTable.VendorAuthorizationPrintoutPopup.SaveButtonLabel
        End Get
    End Property
    Public ReadOnly Property SaveButtonToolTip As String
        Get
            Return StringTable.VendorAuthorizationPrintoutPopup.SaveButtonToolTip
        End Get
    End Property
    Public ReadOnly Property CancelButtonLabel As String
        Get
            Return StringTable.VendorAuthorizationPrintoutPopup.CancelButtonLabel
        End Get
    End Property
    Public ReadOnly Property CancelButtonToolTip As String
        Get
            Return StringTable.VendorAuthorizationPrintoutPopup.CancelButtonToolTip
        End Get
    End Property
    Public ReadOnly Property SelectedAuthorizationRequired As String
        Get
            Return StringTable.VendorAuthorizationPrintoutPopup.SelectedAuthorizationRequired
        End Get
    End Property

#End Region

#Region " Properties "

    ' Add here any additional properties that are on the form, return the ones with data first, 
    ' than the ones with lists, or references

    ' it is always a good idea to start with the ID property 
    Public Property VendorID As Integer? Implements VendorAuthorizationPrintoutInterface.VendorID

    'Radio button to select between past, present or future authorization
    Private m_SelectedAuthorization As SelectedVendorAuthorizationPrintoutEnum
    ''' <summary>
    ''' The change notification raises "SelectedAuthorization" rather than this property's own name.
    ''' OnPropertyChangedValidate and OnClosePopup both key on that same name, so the three strings
    ''' must stay in step.
    ''' </summary>
    Public Property SelectedAuthorizationPrintout() As SelectedVendorAuthorizationPrintoutEnum Implements VendorAuthorizationPrintoutInterface.SelectedAuthorizationPrintout
        Get
            Return m_SelectedAuthorization
        End Get
        Set(value As SelectedVendorAuthorizationPrintoutEnum)
            ' Assigning the current value again does nothing. So if a period's ID changes after it
            ' was selected, SelectedVendorAuthorizationID keeps the old ID until the selection
            ' moves to another period.
            If Not value = m_SelectedAuthorization Then
                m_SelectedAuthorization = value
                ' Example: choosing Present with PresentVendorAuthorizationID = 42 sets
                ' SelectedVendorAuthorizationID to 42. If PresentVendorAuthorizationID is Nothing,
                ' the selected ID becomes Nothing and validation then fails.
                Select Case m_SelectedAuthorization
                    Case SelectedVendorAuthorizationPrintoutEnum.Future
                        SelectedVendorAuthorizationID = FutureVendorAuthorizationID
                    Case SelectedVendorAuthorizationPrintoutEnum.Present
                        SelectedVendorAuthorizationID = PresentVendorAuthorizationID
                    Case SelectedVendorAuthorizationPrintoutEnum.Past
                        SelectedVendorAuthorizationID = PastVendorAuthorizationID
                    ' Any enum value that is not one of the three periods clears the selected ID,
                    ' which makes the required-selection error appear.
                    Case Else
                        SelectedVendorAuthorizationID = Nothing
                End Select
                ' The three Selected booleans are notified together, so every radio button
                ' re-reads its state after a change of selection.
                ProcessPropertyChanged(False, "SelectedAuthorization", "PastAuthorizationSelected", "PresentAuthorizationSelected", "FutureAuthorizationSelected")
            End If
        End Set
    End Property

    Public Property PastVendorAuthorizationID As Integer? Implements VendorAuthorizationPrintoutInterface.PastVendorAuthorizationID
    Public Property PastContractStartDate As Date? Implements VendorAuthorizationPrintoutInterface.PastContractStartDate
    Public Property PastContractEndDate As Date? Implements VendorAuthorizationPrintoutInterface.PastContractEndDate
    Public Property PastVendorAuthorizationStatusID As Integer? Implements VendorAuthorizationPrintoutInterface.PastVendorAuthorizationStatusID
    ''' <summary>
    ''' Setting this to False is ignored on purpose. Deselecting a radio button happens by setting
    ''' another button's property to True, and the notification in SelectedAuthorizationPrintout
    ''' then makes this getter return False.
    ''' </summary>
    Public Property PastAuthorizationSelected() As Boolean
        Get
            Return SelectedAuthorizationPrintout = SelectedVendorAuthorizationPrintoutEnum.Past
        End Get
        Set(value As Boolean)
            If value Then SelectedAuthorizationPrintout = SelectedVendorAuthorizationPrintoutEnum.Past
        End Set
    End Property
    Private m_PastAuthorizationVisible As Boolean
    ''' <summary>
    ''' The Visible setters only store the value and raise no change notification. A view bound to
    ''' them sees only the values present when it reads them.
    ''' </summary>
    Public Property PastAuthorizationVisible() As Boolean Implements VendorAuthorizationPrintoutInterface.PastAuthorizationVisible
        Get
            Return m_PastAuthorizationVisible
        End Get
        Set(value As Boolean)
            If Not value = m_PastAuthorizationVisible Then
                m_PastAuthorizationVisible = value
            End If
        End Set
    End Property


    Public Property PresentVendorAuthorizationID As Integer? Implements VendorAuthorizationPrintoutInterface.PresentVendorAuthorizationID
    Public Property PresentContractStartDate As Date? Implements VendorAuthorizationPrintoutInterface.PresentContractStartDate
    Public Property PresentContractEndDate As Date? Implements VendorAuthorizationPrintoutInterface.PresentContractEndDate
    Public Property PresentVendorAuthorizationStatusID As Integer? Implements VendorAuthorizationPrintoutInterface.PresentVendorAuthorizationStatusID
    Public Property PresentAuthorizationSelected() As Boolean
        Get
            Return SelectedAuthorizationPrintout = SelectedVendorAuthorizationPrintoutEnum.Present
        End Get
        Set(value As Boolean)
            If value Then SelectedAuthorizationPrintout = SelectedVendorAuthorizationPrintoutEnum.Present
        End Set
    End Property
    Private m_PresentAuthorizationVisible As Boolean
    Public Property PresentAuthorizationVisible() As Boolean Implements VendorAuthorizationPrintoutInterface.PresentAuthorizationVisible
        Get
            Return m_PresentAuthorizationVisible
        End Get
        Set(value As Boolean)
            If Not value = m_PresentAuthorizationVisible Then
                m_PresentAuthorizationVisible = value
            End If
        End Set
    End Property


    Public Property FutureVendorAuthorizationID As Integer? Implements VendorAuthorizationPrintoutInterface.FutureVendorAuthorizationID
    Public Property FutureContractStartDate As Date? Implements VendorAuthorizationPrintoutInterface.FutureContractStartDate
    Public Property FutureContractEndDate As Date? Implements VendorAuthorizationPrintoutInterface.FutureContractEndDate
    Public Property FutureVendorAuthorizationStatusID As Integer? Implements VendorAuthorizationPrintoutInterface.FutureVendorAuthorizationStatusID
    Public Property FutureAuthorizationSelected() As Boolean
        Get
            Return SelectedAuthorizationPrintout = SelectedVendorAuthorizationPrintoutEnum.Future
        End Get
        Set(value As Boolean)
            If value Then SelectedAuthorizationPrintout = SelectedVendorAuthorizationPrintoutEnum.Future
        End Set
    End Property

    Private m_FutureAuthorizationVisible As Boolean
    Public Property FutureAuthorizationVisible() As Boolean Implements VendorAuthorizationPrintoutInterface.FutureAuthorizationVisible
        Get
            Return m_FutureAuthorizationVisible
        End Get
        Set(value As Boolean)
            If Not value = m_FutureAuthorizationVisible Then
                m_FutureAuthorizationVisible = value
            End If
        End Set
    End Property
    Public Property SelectionCount As Integer = 0 Implements VendorAuthorizationPrintoutInterface.SelectionCount

    ''' <summary>
    ''' This is a plain auto property with no notification. It is written only by the
    ''' SelectedAuthorizationPrintout setter and read by validation and by the printout task.
    ''' </summary>
    Public Property SelectedVendorAuthorizationID As Integer? Implements VendorAuthorizationPrintoutInterface.SelectedVendorAuthorizationID

#End Region

#Region " Loading Data [Asynchronous Support] "

    Public Sub LoadData()
        Try
            ' The Finally block hides the indicators even if the query throws, so a failed load
            ' does not leave the popup showing as busy.
            ShowLoadingIndicators()

            ' any additional code necessary to fill the forms
            Queries.GetVendorAuthorizationPrintoutPopupDataByVendorID(VendorID, Me)

        Finally
            HideLoadingIndicators()
        End Try

    End Sub

#End Region

#Region " OnPropertyChangedValidate - Critical Business Logic and/or Critical Validation Logic "
    Protected Overrides Sub OnPropertyChangedValidate(e As PropertyChangedEventArgs)

        ' critical business logic - validation should be limited to formating validation this is not 
        ' necessary in most stuations except data integrity would be compromised if action not taken, 
        ' should not be used to actually make changes to the records for saving, 
        ' only notification should be shown if needed no auto corrections should be made on save

        MyBase.OnPropertyChangedValidate(e)

        ' The base validation runs first, and this popup adds its own rule only for the selection.
        Select Case e.PropertyName

            Case "SelectedAuthorization"
                ' The error is raised whenever the chosen period has no authorization ID, for
                ' example when Future is picked but FutureVendorAuthorizationID is Nothing. This
                ' is the check that allows the printout to use Value later.
                If Not SelectedVendorAuthorizationID.HasValue Then AddValidationError(e.PropertyName, Me.SelectedAuthorizationRequired, MessageType.Erratum)

        End Select

    End Sub

#End Region

#Region "Close Popup - the actual actions to save or cancel "

    ''' <summary>
    ''' If validation fails, the base close is skipped and no printout starts, so the popup stays
    ''' open showing the error.
    ''' </summary>
    Protected Overrides Sub OnClosePopup(Optional value As Object = Nothing)

        'Also need a Me.ValidateProperties here to make sure the data that is loaded in nothing changes before allowing the cancel event
        'that is if no validation errors then drop through and mark close popup as true (false if there are validation errors).
        If ValidateProperties(True, "SelectedAuthorization") Then

            ' The base close runs before printing begins, so the popup closes while the document
            ' is still being prepared.
            MyBase.OnClosePopup(value)

            ' This indicator is not hidden in this method. It is hidden in the Finally block of
            ' OnThreadedPrintout, so the show and the hide happen in different tasks.
            ShowLoadingIndicators()

            'Print the selected Authorization
            StartAsynchronousTasks( _
                New System.Tuple(Of System.Action(Of Object), Object)(New System.Action(Of Object)(AddressOf OnThreadedPrintout), Nothing))
        End If

    End Sub


    ''' <summary>
    ''' This is called from the Close command (Update/Save/Close) and print the selected Authorization
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Private Sub OnThreadedPrintout(value As Object)
        Try
            ' Value relies on the validation in OnClosePopup having confirmed a selected ID. The
            ' Using block disposes the flow document once PreviewFile returns.
            Using flowDoc As PdfSharp.Wrapper.FlowDocument = Queries.GetVendorAuthorizationPrintout(SelectedVendorAuthorizationID.Value)
                PreviewHelper.PreviewFile(flowDoc)
            End Using
        Finally
            ' This hides the indicator shown in OnClosePopup, and it runs whether the query or the
            ' preview succeeds or throws.
            HideLoadingIndicators()
        End Try
    End Sub


#End Region

End Class
