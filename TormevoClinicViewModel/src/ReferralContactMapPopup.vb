' Supplies view models for referral contact popups: display text for one organization, a map
' popup, and a dialog for picking individuals to attach to an organization. ReferralDetailClass
' turns an OrganizationVM into display-ready strings and substitutes empty text for most missing
' values. ReferralContactMapPopup builds a list of "$"-delimited location strings. The list starts
' with the family's or clinic's own address, then adds each selected organization, geocoding any
' organization whose coordinates are missing. ShowIndividualsList wraps each individual in an
' IndividualItem whose check-state event drives selection validation and the select-all flag. On
' OK it checks that no chosen individual is already paired with this organization in the shared
' AddIndividuals collection, whose entries are AddIndividualsToList records.
Imports System.Collections.ObjectModel

''' <summary>
''' Read-only display adapter over one OrganizationVM; every property returns text rather than the
''' underlying objects.
''' </summary>
Public Class ReferralDetailClass
    Private m_Organization As OrganizationVM
    ''' <summary>
    ''' Address and contact person are captured once here, so a later change to the organization's
    ''' PhysicalAddress or ContactPerson reference is not seen; the other properties read the
    ''' organization on each access.
    ''' </summary>
    Sub New(ByVal Organization As OrganizationVM)
        m_Organization = Organization
        _Address = Organization.PhysicalAddress
        _Person = Organization.ContactPerson
    End Sub

    ''' <summary>
    ''' These initial instances are replaced in the constructor, whose body runs after field
    ''' initializers, so the fields end up holding whatever the organization supplied, possibly
    ''' Nothing.
    ''' </summary>
    Private _Address As New Model.Address
    Private _Person As New Tormevo.Model.Person

    Public ReadOnly Property ProgramName As String
        Get
            ' ReferralType is read without a check, so the organization must have one; only a
            ' missing name becomes empty text.
            If m_Organization.ReferralType.Name Is Nothing Then
                Return String.Empty
            Else
                Return m_Organization.ReferralType.Name
            End If
        End Get
    End Property
    Public ReadOnly Property ProviderName As String
        Get
            If m_Organization.Name Is Nothing Then
                Return String.Empty
            Else
                Return m_Organization.Name
            End If
        End Get
    End Property

    Public ReadOnly Property ContactPersonName As String
        Get
            ' Only the first name is shown, not a full name.
            If _Person Is Nothing Then
                Return String.Empty
            Else
                Return _Person.FirstName
            End If
        End Get
    End Property
    Public ReadOnly Property FinalAddress As String
        Get
            ' VB's & treats Nothing as empty text, so missing parts leave extra spaces instead of
            ' failing: StreetAddress1 "12 Main", StreetAddress2 Nothing, City "Springfield",
            ' ZipCode "12345" gives "12 Main  Springfield 12345".
            If _Address IsNot Nothing Then
                Return _Address.StreetAddress1 & " " & _Address.StreetAddress2 & " " & _Address.City & " " & _Address.ZipCode
            Else
                Return String.Empty
            End If
        End Get
    End Property
    Public ReadOnly Property Email As String
        Get
            If _Person IsNot Nothing Then

                If _Person.EmailAddress Is Nothing Then
                    Return String.Empty
                Else

                    Return _Person.EmailAddress
                End If
            Else
                Return String.Empty

            End If

        End Get
    End Property

    Public ReadOnly Property TelephoneNumber As String

        Get

            If m_Organization.TelephoneNumber Is Nothing Then
                Return String.Empty
            Else

                Return m_Organization.TelephoneNumber
            End If
        End Get
    End Property

    Public ReadOnly Property WebSite As String

        Get

            If m_Organization.WebsiteURL Is Nothing Then
                Return String.Empty
            Else
                Return m_Organization.WebsiteURL
            End If
        End Get
    End Property


    Public ReadOnly Property Miles As String

        Get

            If CStr(m_Organization.Miles) Is Nothing Then
                Return String.Empty
            Else
                Return CStr(m_Organization.Miles)
            End If
        End Get
    End Property

    Public ReadOnly Property HoursofOperationDisplay As String
        Get
            ' Returns Nothing, not empty text, when there are no hours entries.
            If m_Organization.HoursOfOperationVM IsNot Nothing AndAlso m_Organization.HoursOfOperationVM.Count > 0 Then
                ' The single 24-hour message is used only when every entry is marked
                ' TwentyFourHour; a mix falls through to the per-day lines below.
                If m_Organization.HoursOfOperationVM.All(Function(_I) _I.TwentyFourHour = True) Then
                    Return "Organization is open 24 Hours"
                Else
                    Dim Builder As New Text.StringBuilder
                    ' One line per entry, in collection order. Closed days get a fixed "<Day> will
                    ' be closed" sentence, and open days use the FullDisplayValue of a temporary
                    ' HoursOfOperationVM wrapper. The result ends with a line break.
                    For Each item As Model.HoursOfOperation In m_Organization.HoursOfOperationVM

                        If item.Closed Then
                            If item.DayOfWeek = DayOfWeek.Sunday Then Builder.Append("Sunday will be closed")
                            If item.DayOfWeek = DayOfWeek.Monday Then Builder.Append("Monday will be closed")
                            If item.DayOfWeek = DayOfWeek.Tuesday Then Builder.Append("Tuesday will be closed")
                            If item.DayOfWeek = DayOfWeek.Wednesday Then Builder.Append("Wednesday will be closed")
                            If item.DayOfWeek = DayOfWeek.Thursday Then Builder.Append("Thursday will be closed")
                            If item.DayOfWeek = DayOfWeek.Friday Then Builder.Append("Friday will be closed")
                            If item.DayOfWeek = DayOfWeek.Saturday Then Builder.Append("Saturday will be closed")
                            Builder.AppendLine()
                        Else
                            Dim tmp As New HoursOfOperationVM(item)
                            Builder.Append(tmp.FullDisplayValue)
                            Builder.AppendLine()

                        End If

                    Next
                    Return Builder.ToString()
                End If

            Else
                Return Nothing

            End If

        End Get
    End Property

End Class
''' <summary>
''' Holds the data for a map popup: the URI of a local HTML page and the list of location strings,
''' plus a cancel command that reports back through CancelButtonPressed.
''' </summary>
Public Class ReferralContactMapPopup
    Inherits ViewModelBase


    Public Event CancelButtonPressed()
    ''' <summary>
    ''' The first Locations entry is the family's home when it has a physical address. It reads
    ''' LivingIndividuals(0), so such a family needs at least one living individual. Each entry has
    ''' the form "latitude$longitude$name$address".
    ''' </summary>
    Public Sub New(ByVal OrgResults As IList(Of OrganizationVM), ByVal Family As Model.Family)

        Dim dps As String = IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location) & "\Resources\Html\Navigator.html"
        WebAddress = New Uri(dps)

        m_Locations.Clear()
        If Family.PhysicalAddress IsNot Nothing Then
            Dim familyLocation As String = Family.PhysicalAddress.Latitude.ToString() & "$" & Family.PhysicalAddress.Longitude.ToString() & "$" & Family.LivingIndividuals(0).FullName & "$" & Family.PhysicalAddress.GetFullAddress()
            m_Locations.Add(familyLocation)
        End If


        ' Only organizations that are selected and have a physical address are added, in the order
        ' of OrgResults.
        For Each item In OrgResults
            If item.IsSelected AndAlso item.PhysicalAddress IsNot Nothing Then
                If item.PhysicalAddress IsNot Nothing Then


                    ' The double negatives read as "latitude is Nothing or longitude is Nothing",
                    ' so geocoding runs when either coordinate is missing. The result is written
                    ' back into the organization's own address object, so later popups reuse it.
                    If Not item.PhysicalAddress.Latitude IsNot Nothing Or Not item.PhysicalAddress.Longitude IsNot Nothing Then
                        Dim doc As XDocument = Model.GeoCoder.GetGeocodeData(item.PhysicalAddress.GetFullAddress())
                        If doc IsNot Nothing Then
                            ' Single requires exactly one status element in the response and
                            ' throws otherwise; only an "OK" status copies the first location's
                            ' lat and lng.
                            Dim statusCode As String = doc.Descendants("status").Single().Value
                            If statusCode = "OK" Then
                                item.PhysicalAddress.Latitude = doc.Descendants("location")(0).Element("lat").Value
                                item.PhysicalAddress.Longitude = doc.Descendants("location")(0).Element("lng").Value
                            End If

                        End If

                    End If
                End If
                ' When geocoding returned nothing or a non-OK status, the entry is still added,
                ' using the address's current coordinates.
                Dim lo As String = item.PhysicalAddress.Latitude.ToString() & "$" & item.PhysicalAddress.Longitude.ToString() & "$" & item.Name & "$" & item.FinalAddress.ToString()

                m_Locations.Add(lo)
                ' Raised after each added entry, because Locations is a plain List that gives no
                ' change notification of its own.
                RaisePropertyChanged("Locations")


            End If
        Next


    End Sub

    ''' <summary>
    ''' Works like the family constructor, except that the first entry is the current clinic's
    ''' address and ClinicName, read through Clinic.Current.
    ''' </summary>
    Public Sub New(ByVal OrgResults As IList(Of OrganizationVM), ByVal Clinic As Model.Clinic)

        Dim dps As String = IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location) & "\Resources\Html\Navigator.html"
        WebAddress = New Uri(dps)

        m_Locations.Clear()
        If Clinic.Current.CurrentPhysicalAddress IsNot Nothing Then
            Dim clinicLocation As String = Clinic.Current.CurrentPhysicalAddress.Latitude.ToString() & "$" & Clinic.Current.CurrentPhysicalAddress.Longitude.ToString() & "$" & Clinic.Current.ClinicName & "$" & Clinic.Current.CurrentPhysicalAddress.GetFullAddress()
            m_Locations.Add(clinicLocation)

        End If


        For Each item In OrgResults
            If item.IsSelected AndAlso item.PhysicalAddress IsNot Nothing Then
                If item.PhysicalAddress IsNot Nothing Then


                    If Not item.PhysicalAddress.Latitude IsNot Nothing Or Not item.PhysicalAddress.Longitude IsNot Nothing Then
                        Dim doc As XDocument = Model.GeoCoder.GetGeocodeData(item.PhysicalAddress.GetFullAddress())
                        If doc IsNot Nothing Then
                            Dim statusCode As String = doc.Descendants("status").Single().Value
                            If statusCode = "OK" Then
                                item.PhysicalAddress.Latitude = doc.Descendants("location")(0).Element("lat").Value
                                item.PhysicalAddress.Longitude = doc.Descendants("location")(0).Element("lng").Value
                            End If

                        End If

                    End If
                End If
                Dim lo As String = item.PhysicalAddress.Latitude.ToString() & "$" & item.PhysicalAddress.Longitude.ToString() & "$" & item.Name & "$" & item.FinalAddress.ToString()

                m_Locations.Add(lo)
                RaisePropertyChanged("Locations")


            End If
        Next


    End Sub


    Private m_ShowPopup As Boolean
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other settable properties, this setter raises no change notification.
    ''' </summary>
    Private m_IsFirstRound As Boolean
    Public Property IsFirstRound() As Boolean
        Get
            Return m_IsFirstRound
        End Get
        Set(ByVal value As Boolean)
            m_IsFirstRound = value
        End Set
    End Property
    Private m_WebAddress As System.Uri
    Public Property WebAddress() As System.Uri
        Get
            Return m_WebAddress
        End Get
        Set(ByVal value As System.Uri)
            m_WebAddress = value
            RaisePropertyChanged("WebAddress")
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty list, so the constructors' Clear and Add calls work before any
    ''' assignment; replacing the list through the setter notifies the view.
    ''' </summary>
    Private m_Locations As New List(Of String)
    Public Property Locations() As List(Of String)
        Get
            Return m_Locations
        End Get
        Set(ByVal value As List(Of String))
            m_Locations = value
            RaisePropertyChanged("Locations")
        End Set
    End Property
    ''' <summary>
    ''' A new RelayCommand is created on every read.
    ''' </summary>
    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnMAPCancelCommand)
        End Get
    End Property
    ''' <summary>
    ''' Clears the dirty flag before raising CancelButtonPressed, so handlers see an unmodified
    ''' page.
    ''' </summary>
    Private Sub OnMAPCancelCommand(ByVal param As Object)

        ShowPopup = False
        Me.PageIsDirty = False
        RaiseEvent CancelButtonPressed()

    End Sub

End Class

''' <summary>
''' Dialog model for choosing individuals to pair with one organization; the chosen pairs are
''' checked against the caller's AddIndividuals before OK is reported.
''' </summary>
Public Class ShowIndividualsList
    Inherits ViewModelBase

    Private m_IndividualShowPopup As Boolean
    Public Property IndividualShowPopup() As Boolean
        Get
            Return m_IndividualShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_IndividualShowPopup = value
            RaisePropertyChanged("IndividualShowPopup")
        End Set
    End Property

    Private m_PopupTitle As String
    Public Property PopupTitle() As String
        Get
            Return m_PopupTitle
        End Get
        Set(ByVal value As String)
            m_PopupTitle = value
            RaisePropertyChanged("PopupTitle")
        End Set
    End Property
    Private m_CheckAllIndividual As Boolean
    ''' <summary>
    ''' Setting the flag checks or unchecks every item. Each item change fires IsCheckedChanged,
    ''' which marks the page dirty and reruns ValidateSelection. That may overwrite
    ''' m_CheckAllIndividual mid-loop, but it matches value once all items agree.
    ''' </summary>
    Public Property CheckAllIndividual() As Boolean
        Get
            Return m_CheckAllIndividual
        End Get
        Set(ByVal value As Boolean)
            m_CheckAllIndividual = value
            If m_CheckAllIndividual = True Then
                For Each item In IndividualItems
                    item.Checked = True
                Next
            Else
                For Each item In IndividualItems
                    item.Checked = False
                Next

            End If

            RaisePropertyChanged("CheckAllIndividual")
        End Set
    End Property
    ''' <summary>
    ''' Holds the caller's collection, not a copy, so the duplicate check sees entries the caller
    ''' has added.
    ''' </summary>
    Private m_AddIndividuals As ObservableCollection(Of AddIndividualsToList)
    Public ReadOnly Property AddIndividuals() As ObservableCollection(Of AddIndividualsToList)
        Get
            Return m_AddIndividuals
        End Get
    End Property
    Private m_OrganizationID As Integer
    Public ReadOnly Property OrganizationID() As Integer
        Get
            Return m_OrganizationID
        End Get
    End Property
    ''' <summary>
    ''' A Nothing or empty list gives no items. Items start unchecked and are set through the
    ''' IndividualItem constructor's fields, so no check events fire here; handlers are attached
    ''' only afterwards.
    ''' </summary>
    Sub New(ByVal OrganizationIndividuals As List(Of Model.Individual), ByVal AddIndividuals As ObservableCollection(Of AddIndividualsToList), ByVal OrganizationID As Integer)
        Dim lst As List(Of IndividualItem) = New List(Of IndividualItem)
        If OrganizationIndividuals IsNot Nothing AndAlso OrganizationIndividuals.Count > 0 Then
            lst = OrganizationIndividuals.Select(Function(_i) New IndividualItem(_i.FullName, _i.ID, False)).ToList()

        End If
        m_IndividualItems = lst
        m_AddIndividuals = AddIndividuals
        m_OrganizationID = OrganizationID

        For Each item As IndividualItem In m_IndividualItems
            AddHandler item.IsCheckedChanged, AddressOf IsCheckedChanged
        Next

    End Sub
    ''' <summary>
    ''' CanExecute blocks OK while the page is read-only.
    ''' </summary>
    Public ReadOnly Property OkCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnOk, _
                                    Function(a) Not PageIsReadOnly)

        End Get
    End Property

    Public Event AddIndividualOKCoomand()
    ''' <summary>
    ''' Both validators run before IsValid is read, so the "IndividualIsExists" and
    ''' "IndividualItems" errors are both current; their return values are not used. On success the
    ''' OK event is raised before the popup is hidden.
    ''' </summary>
    Private Sub OnOk(ByVal NavigateTo As Object)

        Validate()
        ValidateSelection()
        If IsValid Then


            RaiseEvent AddIndividualOKCoomand()
            IndividualShowPopup = False
            IsValidationErrorSummaryVisible = False
        Else
            IsValidationErrorSummaryVisible = True

        End If

    End Sub

    ''' <summary>
    ''' Stops at the first checked item already paired with this organization. Example:
    ''' AddIndividuals holds IndividualId 5 with OrganizationID 2. With m_OrganizationID 2 and item
    ''' 5 checked, the error is added; with m_OrganizationID 3, it is cleared.
    ''' </summary>
    Private Function Validate() As Boolean

        Dim flag As Boolean
        For Each item In IndividualItems
            If item.Checked Then

                flag = m_AddIndividuals.Any(Function(_I) _I.IndividualId = item.Id AndAlso _I.OrganizationID = m_OrganizationID)
                If flag Then
                    Exit For
                End If
            End If
        Next
        If flag Then
            AddValidationError("IndividualIsExists", StringTable.ReferralContact.IndividualIsExists, MessageType.Erratum)
        Else
            ClearValidationErrors("IndividualIsExists")

        End If
        Return Not flag


    End Function
    ''' <summary>
    ''' Writes the field, not the CheckAllIndividual property, so items are not rechecked and the
    ''' setter's loop is not re-entered. With no items, All is True and Any is False, so the
    ''' select-all flag turns on while the "IndividualItems" error is added.
    ''' </summary>
    Private Function ValidateSelection() As Boolean
        If IndividualItems.All(Function(_Item) _Item.Checked = True) Then
            m_CheckAllIndividual = True
        Else
            m_CheckAllIndividual = False
        End If
        If m_IndividualItems.Any(Function(_WICCategory) _WICCategory.Checked = True) = True Then
            ClearValidationErrors("IndividualItems")


        Else
            AddValidationError("IndividualItems", StringTable.ReferralContact.IndividualItems, MessageType.Erratum)

        End If
        ' Notifies both names in one call, since the flag and the selection error can change
        ' together.
        RaisePropertyChanged("CheckAllIndividual", "IndividualItems")
    End Function
    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
    ''' <summary>
    ''' Only a dirty, editable page prompts. Yes runs OnOk, which keeps the popup open if validation
    ''' fails; No closes it; Cancel leaves it open. Otherwise a No result is simulated so the popup
    ''' closes directly.
    ''' </summary>
    Private Sub OnCancel(ByVal NavigateTo As Object)
        If PageIsDirty AndAlso Not PageIsReadOnly Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, AddressOf OnMessageBoxClosed, False)
        Else
            OnMessageBoxClosed(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If
    End Sub

    Private Sub OnMessageBoxClosed(e As MessageBoxButtonPressedEventArgs)
        If (e.Result = MessageBoxResult.Yes) Then
            OnOk(Nothing)
        ElseIf (e.Result = MessageBoxResult.No) Then
            IndividualShowPopup = False
        End If

    End Sub

    Private m_IndividualItems As List(Of IndividualItem)
    Public ReadOnly Property IndividualItems() As List(Of IndividualItem)
        Get
            Return m_IndividualItems
        End Get
    End Property

    Public Event ValidateSelectedIndividuals()
    ''' <summary>
    ''' Handles every item's IsCheckedChanged. Any check change marks the page dirty and refreshes
    ''' the select-all flag and selection error, then lets listeners react through
    ''' ValidateSelectedIndividuals.
    ''' </summary>
    Public Sub IsCheckedChanged()
        Me.PageIsDirty = True
        ValidateSelection()
        RaiseEvent ValidateSelectedIndividuals()

    End Sub


End Class


''' <summary>
''' One selectable row in the individuals dialog, carrying a name, an ID and a check state that
''' reports each change through IsCheckedChanged.
''' </summary>
Public Class IndividualItem
    Inherits ViewModelBase

    Private m_FullName As String
    Public Property FullName() As String
        Get
            Return m_FullName
        End Get
        Set(ByVal value As String)
            m_FullName = value
        End Set
    End Property
    Private m_Id As Integer
    Public Property Id() As Integer
        Get
            Return m_Id
        End Get
        Set(ByVal value As Integer)
            m_Id = value
        End Set
    End Property
    Private m_IsChecked As Boolean
    Public Property Checked() As Boolean
        Get
            Return m_IsChecked
        End Get
        Set(ByVal value As Boolean)
            ' Raises both notifications on every set, even when the value is unchanged.
            m_IsChecked = value
            RaisePropertyChanged("Checked")
            RaiseEvent IsCheckedChanged()
        End Set
    End Property
    Public Sub New(ByVal _Name As String, ByVal _Id As Integer, ByVal _IsChecked As Boolean)
        m_FullName = _Name
        m_Id = _Id
        m_IsChecked = _IsChecked
    End Sub

    Public Event IsCheckedChanged()
End Class


''' <summary>
''' Immutable record of one individual-organization pairing, matched by IndividualId and
''' OrganizationID in ShowIndividualsList.Validate.
''' </summary>
Public Class AddIndividualsToList
    Inherits ViewModelBase
    Private m_IndividualId As Integer
    Public ReadOnly Property IndividualId() As Integer
        Get
            Return m_IndividualId
        End Get
    End Property

    Private m_OrganizationID As Integer
    Public ReadOnly Property OrganizationID() As Integer
        Get
            Return m_OrganizationID
        End Get
    End Property
    Private m_FullName As String
    Public ReadOnly Property FullName() As String
        Get
            Return m_FullName
        End Get
    End Property

    Private m_ProgramType As String
    Public ReadOnly Property ProgramType() As String
        Get
            Return m_ProgramType
        End Get
    End Property
    Private m_OrganizationName As String
    Public ReadOnly Property OrganizationName() As String
        Get
            Return m_OrganizationName
        End Get
    End Property

    ''' <summary>
    ''' Values are copied at construction, so later renames in the source objects are not reflected.
    ''' ReferralType.Name is read without a check, so ReferralType must be set.
    ''' </summary>
    Public Sub New(ByVal Individual As IndividualItem, ByVal Organization As OrganizationVM)
        m_IndividualId = Individual.Id
        m_OrganizationID = Organization.ID
        m_FullName = Individual.FullName
        m_ProgramType = Organization.ReferralType.Name
        m_OrganizationName = Organization.Name

    End Sub

End Class
