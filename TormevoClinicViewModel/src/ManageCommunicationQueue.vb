' Turns queued communication rows into screen rows, decides for each row which channels (print,
' e-mail, phone) are allowed and preselected, and completes the checked rows by merging templates,
' printing, e-mailing or texting them and recording the result. BuildParticipantCommunicationList
' builds the rows and wires each row's print and e-mail clicks to handlers. Save and
' OnCompleteCommunications check validity, then run the appointment step and the other area steps,
' each of which calls MailMerge per row. MailMerge leaves the merged text in m_flowstring and the
' laid-out document in m_fd, so it must run just before each print or send that uses them. When
' the appointment step fully succeeds the screen is reset and reinitialized; otherwise only the
' unsent appointment rows stay.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports Tormevo.Clinic.ViewModel.Common
Imports Tormevo.ProxyService
Imports Tormevo.Framework.Utility
Imports Tormevo.Model
Imports System.Windows.Controls.Primitives
Imports System.Xml
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows.Markup
Imports System.Windows.Documents
Imports Tormevo.Common.WebServices

Partial Public Class ManageCommunicationQueue
    Inherits ViewModelBase
    Implements ISavable

#Region "Private Functions"
    ''' <summary>
    ''' Each queue row is copied into a new ParticipantCommunication and filled in from the cached
    ''' families, appointments, template types, clinics and communication types. The template type
    ''' and communication type names are looked up with First(), so every row's TemplateTypeID and
    ''' CommunicationTypeID must be present in those caches or the call throws. Empty input gives an
    ''' empty list and raises no property change, but the print-selected flag is still recomputed.
    ''' </summary>
    Private Function BuildParticipantCommunicationList(ByVal CommunicationQueue As ObservableCollection(Of CommunicationQueue)) As ObservableCollection(Of ParticipantCommunication)
        Dim returnList As New ObservableCollection(Of ParticipantCommunication)
        If CommunicationQueue.Any() Then
            Dim _ParticipantCommunication As ParticipantCommunication = Nothing
            Dim _Family As Family = Nothing
            Dim _Individual As Individual = Nothing

            Dim _Clinic As Tormevo.Model.Clinic = Nothing
            Dim _ClinicMonitoring As List(Of Model.ClinicMonitoring) = Nothing
            Dim _LocalAgency As LocalAgency = Nothing
            Dim _StaffEvent As StaffEvent = Nothing
            Dim _User As AppUser = Nothing
            Dim _Appt As Model.Appointment = Nothing
            Dim _FunctionalArea As String = String.Empty
            ' Family and individual are cleared for each row so that a match found for one row is
            ' not carried into the next.
            For Each _CommunicationQueue As CommunicationQueue In CommunicationQueue
                _ParticipantCommunication = New ParticipantCommunication()
                _Family = Nothing
                _Individual = Nothing

                _CommunicationQueue.CopyValuesTo(_ParticipantCommunication)

                ' The functional area is worked out before any lookups. An "Operations" row skips
                ' the family branch below even when a family is found.
                _FunctionalArea = GetFunctionalAreaName(_ParticipantCommunication)
                ' FirstOrDefault gives Nothing when the family is not in m_AllFamilies, which
                ' leads to the ElseIf below.
                If _ParticipantCommunication.FamilyID IsNot Nothing Then
                    _Family = (From f In m_AllFamilies
                              Where f.ID = _ParticipantCommunication.FamilyID).FirstOrDefault()
                End If

                ' The individual is looked up inside the cached family. The ElseIf is true unless
                ' both StateAgencyID and StaffEventID are set, so only staff rows skip the load.
                If _ParticipantCommunication.IndividualID IsNot Nothing Then
                    If _Family IsNot Nothing Then
                        _Individual = (From f In _Family.AllIndividuals
                                      Where f.ID = _ParticipantCommunication.IndividualID).FirstOrDefault()
                    ElseIf _ParticipantCommunication.StateAgencyID Is Nothing OrElse _ParticipantCommunication.StaffEventID Is Nothing Then
                        ' When the family is not in m_AllFamilies, the individual is loaded on its
                        ' own and supplies the family. Staff rows carry a user id here and are not
                        ' looked up.
                        _Individual = Family.GetIndividual(_ParticipantCommunication.IndividualID)
                        _Family = _Individual.Family
                    End If
                End If

                ' Rows with a family, other than Operations rows, take the participant branch. All
                ' other rows take the clinic, local agency, staff or fallback branch below.
                If _Family IsNot Nothing AndAlso _FunctionalArea <> "Operations" Then
                    _ParticipantCommunication.WICID = _Family.WicId
                    ' PreferredID drives the Select Case at the end, so a family row's preselected
                    ' channel follows the family's preferred method of contact.
                    _ParticipantCommunication.PreferredID = _Family.PreferredMethodOfContact.ID
                    _ParticipantCommunication.Preference = _Family.PreferredMethodOfContact.Name
                    _ParticipantCommunication.ParentGuardianName = _Family.ParentGuardian1.FullName
                    ' The individual's last name is used when an individual was resolved;
                    ' otherwise the first parent or guardian's name is used.
                    _ParticipantCommunication.LastName = If(_Individual IsNot Nothing, _Individual.LastName, _Family.ParentGuardian1.LastName)

                    ' participant id
                    _ParticipantCommunication.ParticipantID = If(_Individual IsNot Nothing, _Individual.ParticipantID, String.Empty)

                    ' Set printing enabled
                    _ParticipantCommunication.PrintEnabled = True

                    ' Set email enabled
                    If _Family.PreferredMethodOfContactID = PreferredMethodOfContact.Print OrElse _Family.PreferredMethodOfContactID = PreferredMethodOfContact.Telephone Then
                        ' Print and Telephone families still get e-mail as an option when an
                        ' address is on file. For example, a Telephone family with an address and
                        ' one auto-dial phone marked do-not-call ends with EmailEnabled True and
                        ' PhoneEnabled False.
                        _ParticipantCommunication.EmailEnabled = Not String.IsNullOrEmpty(_Family.EmailAddress)
                    End If
                    ' E-mail families need an address. SMSEmail families need at least one phone
                    ' marked SMS with a carrier, the same filter the text send uses later.
                    If _Family.PreferredMethodOfContactID = PreferredMethodOfContact.Email Then
                        _ParticipantCommunication.EmailEnabled = Not String.IsNullOrEmpty(_Family.EmailAddress)
                    ElseIf _Family.PreferredMethodOfContactID = PreferredMethodOfContact.SMSEmail Then
                        _ParticipantCommunication.EmailEnabled = _Family.Telephones.Any(Function(p) p.IsSMS.HasValue AndAlso p.IsSMS.Value AndAlso p.CellPhoneCarrier IsNot Nothing)
                    ElseIf _Family.PreferredMethodOfContactID = PreferredMethodOfContact.Telephone Then
                        ' Set phone enabled
                        _ParticipantCommunication.PhoneEnabled = _Family.Telephones.Any(Function(i) i.IsAutoDial AndAlso Not i.IsDoNotCall)
                    End If
                    ' The appointment date is filled only for a positive ID that is found in
                    ' m_AllAppointments. Otherwise the date copied from the queue row is left as
                    ' it was.
                    If _ParticipantCommunication.AppointmentID IsNot Nothing AndAlso _ParticipantCommunication.AppointmentID > 0 Then
                        _Appt = (From f In m_AllAppointments
                                Where f.ID = _ParticipantCommunication.AppointmentID).FirstOrDefault()
                        If _Appt IsNot Nothing Then
                            _ParticipantCommunication.AppointmentDate = _Appt.ScheduledDate
                        End If
                    End If
                    ' Go get the appropriate template type
                    _ParticipantCommunication.TemplateType = (From f In m_TemplateTypes
                                                       Where f.ID = _ParticipantCommunication.TemplateTypeID).First().Name
                Else
                    ' Clinic rows use the clinic name in the name column. Their date and template
                    ' label come from the monitoring records.
                    If _ParticipantCommunication.ClinicID IsNot Nothing Then
                        _Clinic = (From f In m_AllClinics
                                  Where f.ID = _ParticipantCommunication.ClinicID).FirstOrDefault()
                        _ParticipantCommunication.ParentGuardianName = _Clinic.ClinicName.Trim()

                        ' Grab the on-site monitoring
                        _ClinicMonitoring = Model.LocalAgencyMonitoring.GetClinicMonitoringByClinicID(_ParticipantCommunication.ClinicID)
                        ' The last monitoring record in list order sets the date and the label.
                        ' For example, if the last record is on-site, the label is "On-Site
                        ' Monitoring".
                        If _ClinicMonitoring.Any() Then
                            _ParticipantCommunication.AppointmentDate = _ClinicMonitoring.Last().ScheduledStartDate.GetValueOrDefault()
                            _ParticipantCommunication.TemplateType = If(_ClinicMonitoring.Last().IsOnSiteMonitoring, "On-Site Monitoring", "Self Monitoring")
                        End If

                        ' For clinics, e-mail and print exclude each other: an address on file
                        ' means e-mail only, and no address means print only.
                        If Not String.IsNullOrEmpty(_Clinic.EmailAddress) Then
                            ' The Select Case below compares PreferredID against the enum.
                            _ParticipantCommunication.PreferredID = PreferredMethodOfContact.Email
                            _ParticipantCommunication.Preference = GetName(PreferredMethodOfContact.Email)
                            _ParticipantCommunication.EmailEnabled = True
                            _ParticipantCommunication.PrintEnabled = False
                        Else
                            _ParticipantCommunication.PreferredID = PreferredMethodOfContact.Print
                            _ParticipantCommunication.Preference = GetName(PreferredMethodOfContact.Print)
                            _ParticipantCommunication.EmailEnabled = False
                            _ParticipantCommunication.PrintEnabled = True
                        End If
                    ElseIf _ParticipantCommunication.LocalAgencyID IsNot Nothing Then
                        ' Grab the on-site monitoring
                        _ClinicMonitoring = Model.LocalAgencyMonitoring.GetClinicMonitoringByLocalAgencyID(_ParticipantCommunication.LocalAgencyID)
                        If _ClinicMonitoring.Any() Then
                            _ParticipantCommunication.AppointmentDate = _ClinicMonitoring.Last().ScheduledStartDate.GetValueOrDefault()
                            _ParticipantCommunication.TemplateType = If(_ClinicMonitoring.Last().IsOnSiteMonitoring, "On-Site Monitoring", "Self Monitoring")
                        End If

                        ' The local agency is loaded on its own, not from a cache. Its name goes
                        ' in the name column, as with clinics.
                        _LocalAgency = LocalAgency.GetLocalAgency(_ParticipantCommunication.LocalAgencyID)
                        _ParticipantCommunication.ParentGuardianName = _LocalAgency.LocalAgencyName.Trim()

                        ' The same rule as for clinics applies: an agency e-mail address means
                        ' e-mail only, and no address means print only.
                        If Not String.IsNullOrEmpty(_LocalAgency.EmailAddress) Then
                            _ParticipantCommunication.PreferredID = PreferredMethodOfContact.Email
                            _ParticipantCommunication.Preference = GetName(PreferredMethodOfContact.Email)
                            _ParticipantCommunication.EmailEnabled = True
                            _ParticipantCommunication.PrintEnabled = False
                        Else
                            _ParticipantCommunication.PreferredID = PreferredMethodOfContact.Print
                            _ParticipantCommunication.Preference = GetName(PreferredMethodOfContact.Print)
                            _ParticipantCommunication.EmailEnabled = False
                            _ParticipantCommunication.PrintEnabled = True
                        End If
                    Else
                        'Get AppUser 

                        If _ParticipantCommunication.IndividualID IsNot Nothing AndAlso _ParticipantCommunication.StateAgencyID IsNot Nothing AndAlso _ParticipantCommunication.StaffEventID IsNot Nothing Then
                            ' On staff rows IndividualID holds an app user ID, so it is passed to
                            ' AppUser.GetUser rather than to the family lookup.
                            _User = AppUser.GetUser(_ParticipantCommunication.IndividualID)
                            ' For a training event, the date shown is its scheduled date and the
                            ' template type shown is its description.
                            If _ParticipantCommunication.StaffEventID IsNot Nothing AndAlso _ParticipantCommunication.StaffEventID > 0 Then
                                _StaffEvent = StaffEvent.GetTrainingEvent(_ParticipantCommunication.StaffEventID)
                                _ParticipantCommunication.AppointmentDate = _StaffEvent.ScheduledDate
                                _ParticipantCommunication.TemplateType = _StaffEvent.Description
                            End If

                            _ParticipantCommunication.ParentGuardianName = _User.FullName
                            ' Unlike clinics and agencies, a staff user with an e-mail address
                            ' keeps both e-mail and print enabled. Only e-mail is preselected,
                            ' because PreferredID is Email.
                            If Not String.IsNullOrEmpty(_User.EmailAddress) Then
                                _ParticipantCommunication.PreferredID = PreferredMethodOfContact.Email
                                _ParticipantCommunication.Preference = GetName(PreferredMethodOfContact.Email)
                                _ParticipantCommunication.EmailEnabled = True
                                _ParticipantCommunication.PrintEnabled = True
                            Else
                                _ParticipantCommunication.PreferredID = PreferredMethodOfContact.Print
                                _ParticipantCommunication.Preference = GetName(PreferredMethodOfContact.Print)
                                _ParticipantCommunication.EmailEnabled = False
                                _ParticipantCommunication.PrintEnabled = True
                            End If
                        Else
                            ' Rows that match no family, clinic, agency or staff event fall back
                            ' to print only, with a blank name.
                            _ParticipantCommunication.ParentGuardianName = ""
                            _ParticipantCommunication.PreferredID = PreferredMethodOfContact.Print
                            _ParticipantCommunication.Preference = GetName(PreferredMethodOfContact.Print)
                            _ParticipantCommunication.EmailEnabled = False
                            _ParticipantCommunication.PrintEnabled = True
                        End If

                    End If
                End If

                ' Go get the appropriate communication type
                _ParticipantCommunication.CommunicationType = (From f In m_AllCommunicationTypes
                                                              Where f.ID = _ParticipantCommunication.CommunicationTypeID).First().Name

                ' Determine what to enable
                Select Case _ParticipantCommunication.PreferredID
                    ' Only the channel named by PreferredID is checked, and only if that channel
                    ' is enabled. For example, an SMSEmail family with no SMS-capable phone ends
                    ' with nothing checked. A PreferredID not listed here leaves the check flags
                    ' as copied from the queue.
                    Case PreferredMethodOfContact.Print, PreferredMethodOfContact.EmailPrint
                        _ParticipantCommunication.Email = False
                        _ParticipantCommunication.Print = _ParticipantCommunication.PrintEnabled
                        _ParticipantCommunication.Phone = False
                    Case PreferredMethodOfContact.Email, PreferredMethodOfContact.SMSEmail
                        _ParticipantCommunication.Email = _ParticipantCommunication.EmailEnabled
                        _ParticipantCommunication.Print = False
                        _ParticipantCommunication.Phone = False
                    Case PreferredMethodOfContact.Telephone
                        _ParticipantCommunication.Email = False
                        _ParticipantCommunication.Print = False
                        _ParticipantCommunication.Phone = _ParticipantCommunication.PhoneEnabled
                End Select

                ' Each row raises its print and e-mail clicks into this view model, so the rows in
                ' the returned list stay wired to it.
                AddHandler _ParticipantCommunication.IsPrintClicked, AddressOf OnPrintClicked
                AddHandler _ParticipantCommunication.IsEmailClicked, AddressOf OnEmailClicked
                returnList.Add(_ParticipantCommunication)
            Next

            ' Listeners to MassParticipantCommunications are notified only when there was at least
            ' one queue row.
            RaisePropertyChanged("MassParticipantCommunications")
        End If

        ' The print-selected flag is recomputed after the preselection above. Validate and
        ' OnCompleteCommunications rely on it.
        SetIsAnyPrintSelected()

        Return returnList
    End Function

    ''' <summary>
    ''' The row is turned back into a CommunicationQueue because the merge routines take queue rows.
    ''' The routine is chosen by functional area. Only the "Appointment" area checks for empty
    ''' output, and it is the only case that returns False, after posting a status message. Parse
    ''' errors from the merged text are not caught here.
    ''' </summary>
    Private Function MailMerge(ByVal _ParticipantCommunication As ParticipantCommunication, ByVal _CommunicationTemplate As CommunicationTemplate) As Boolean
        Dim _CommunicationQueue As New CommunicationQueue()
        _ParticipantCommunication.CopyValuesTo(_CommunicationQueue)

        Dim _FunctionalArea As String = GetFunctionalAreaName(_CommunicationQueue)
        Dim error_str As String = ""
        Select Case _FunctionalArea
            Case "Appointment"
                m_flowstring = CommunicationModule.ManageCommunicationQueueMailMerge(_CommunicationQueue, _CommunicationTemplate)
                If (String.IsNullOrEmpty(m_flowstring)) Then
                    error_str = StringTable.Vendor.Communication.NoContentInAppointmentPrintEmail
                End If
            Case "Family"
                m_flowstring = CommunicationModule.FamilyCommunicationMailMerge(_CommunicationQueue, _CommunicationTemplate, Nothing, Nothing, Nothing)
            Case "Finance"
                m_flowstring = CommunicationModule.FinanceCommunicationMailMerge(_CommunicationQueue, _CommunicationTemplate)
            Case "Food"
                m_flowstring = CommunicationModule.FoodCommunicationMailMerge(_CommunicationQueue, _CommunicationTemplate)
            Case "Operations"
                m_flowstring = CommunicationModule.OperationsCommunicationMailMerge(_CommunicationQueue, _CommunicationTemplate)
            Case "Vendor"
                m_flowstring = CommunicationModule.VendorCommunicationMailMerge(_CommunicationQueue, _CommunicationTemplate)
            Case "Outreach"
                m_flowstring = CommunicationModule.OutreachCommunicationMailMerge(_CommunicationQueue, _CommunicationTemplate)
        End Select
        If Not String.IsNullOrEmpty(error_str) Then
            PostStatusMessage(error_str)
            Return False
        End If

        ' A bare ampersand is not valid XML, so XmlReader would fail on it. Bare ampersands are
        ' escaped and existing entities are kept. This text is also what the e-mail and text sends
        ' below use, since they read m_flowstring after this call.
        m_flowstring = Regex.Replace(m_flowstring, "&(?!(?:amp|lt|gt|quot|apos|#[0-9]+|#x[0-9a-fA-F]+);)", "&amp;")
        ' The escaped text is read as XAML. TryCast gives Nothing when the root element is not a
        ' FlowDocument.
        Dim flowStringReader As New StringReader(m_flowstring)
        Dim flowXmlReader As XmlReader = XmlReader.Create(flowStringReader)
        m_fd = TryCast(XamlReader.Load(flowXmlReader), FlowDocument)
        ' The page size is taken from the printable area of m_prntDialog, so the print dialog must
        ' be set up before any merge.
        m_fd.PageHeight = m_prntDialog.PrintableAreaHeight
        m_fd.PageWidth = m_prntDialog.PrintableAreaWidth
        m_fd.PagePadding = New System.Windows.Thickness(24, 24, 24, 24)
        m_fd.ColumnGap = 1
        m_fd.ColumnRuleWidth = 1
        ' The column width fills the page less the gap and padding, which gives a single column.
        ' For example, a printable width of 816 gives 816 - 1 - 24 - 24 = 767.
        m_fd.ColumnWidth = m_fd.PageWidth - m_fd.ColumnGap - m_fd.PagePadding.Left - m_fd.PagePadding.Right
        ' The font string lists several families, and WPF uses the first one that is available.
        m_fd.FontFamily = New System.Windows.Media.FontFamily("arial, courier, times")
        Return True
    End Function

    ''' <summary>
    ''' The screen is valid when, with some print selected, whether mailing labels are printed is
    ''' answered.
    ''' </summary>
    Public Overloads Function Validate() As Boolean Implements ISavable.Validate
        ' The mailing-labels question is checked only when some print is selected. IsValid also
        ' reflects any earlier validation errors.
        If IsAnyPrintSelected Then
            Validate("PrintMailingLabelsYN")
        End If
        Return IsValid
    End Function

    ''' <summary>
    ''' Saving completes the checked communications (OnCompleteCommunications): each one sent is
    ''' recorded in the communication queue with its outcome. False when nothing is checked or the
    ''' screen is not valid.
    ''' </summary>
    Public Function Save() As Boolean Implements ISavable.Save
        ' OrElse stops the check early, so Validate is not run when nothing is checked. Once
        ' completion has run, this returns True even if some appointment merges failed.
        If Not GetAllCheckedCommunications().Any() OrElse Not Validate() Then Return False
        OnCompleteCommunications(Nothing)
        Return True
    End Function

    ''' <summary>
    ''' The checked state and the validity are worked out again here, so this also works when it is
    ''' called without Save. The param argument is not used.
    ''' </summary>
    Private Sub OnCompleteCommunications(ByVal param As Object)
        Dim _AnyCheckedCommunications = GetAllCheckedCommunications().Any()
        If IsAnyPrintSelected Then
            Validate("PrintMailingLabelsYN")
        End If
        If _AnyCheckedCommunications AndAlso IsValid Then
            ' The print flag is refreshed before sending, in case rows were checked or unchecked
            ' since the list was built.
            SetIsAnyPrintSelected()

            ' The sent counters are reset at the start of each run of completion.
            m_SentEmails = 0
            m_SentMails = 0
            m_SentToPhones = 0
            Dim _PrintedCommunicationQueues As New List(Of CommunicationQueue)
            ' The appointment step runs first. Its result alone decides whether the screen is
            ' reset or only the failed appointment rows are kept.
            Dim _FinishedAppointmentCommunications As Boolean = CompleteAppointmentCommunications(_PrintedCommunicationQueues)

            ' The other areas are completed whatever the appointment result. Each one adds its
            ' printed rows to the same list for the labels popup.
            CompleteFamilyCommunications(_PrintedCommunicationQueues)
            CompleteFinanceCommunications(_PrintedCommunicationQueues)
            CompleteFoodCommunications(_PrintedCommunicationQueues)
            CompleteOperationsCommunications(_PrintedCommunicationQueues)
            CompleteVendorCommunications(_PrintedCommunicationQueues)
            ' Give them an opportunity to print out any printed communications
            If _PrintedCommunicationQueues.Any() Then
                OnPrintLabelsPopup(_PrintedCommunicationQueues)
            End If
            ' On full success, the template choice, queue and list are cleared, the data is
            ' reloaded with Initialize, the action buttons are disabled, and a result message is
            ' posted.
            If _FinishedAppointmentCommunications Then
                SelectedTemplateType = Nothing
                FilteredMassParticipantCommunications = m_MassParticipantCommunications
                m_CommunicationQueue = Nothing
                m_MassParticipantCommunications.Clear()

                Initialize()

                IsPreviewButtonEnabled = False
                IsAttachmentsButtonEnabled = False
                AttachmentVisible = False
                IsCompleteButtonEnabled = False

                PostStatusMessage(GetResultMessage(), Events.StatusMessageTypeEnum.Informational)
                RaisePropertyChanged("ShowAppointmentCommunications", "ShowFamilyCommunications", "ShowFinanceCommunications", "ShowFoodCommunications", "ShowOperationsCommunications", "ShowVendorCommunications")
            Else
                ' since appointment communications failed; let's remove the appointments where the communications were not sent
                m_AppointmentCommunicationControl.AppointmentCommunicationsControlList = m_AppointmentCommunicationControl.AppointmentCommunicationsControlList.Where(Function(x) x.CommunicationSent = False).ToObservableCollection()
                ' Only rows whose communication was not sent are kept, so a retry goes only to the
                ' rows that failed. The filtered set is set again because the appointment step
                ' sets it to Nothing when it finishes.
                m_FilteredAppointmentCommunications = m_AppointmentCommunicationControl.AppointmentCommunicationsControlList
            End If
        End If
    End Sub

    ''' <summary>
    ''' This returns False if any merge failed. A failed row is skipped with Continue For, and
    ''' UpdateCommunicationQueue records it only when its letter was already printed; otherwise it
    ''' stays unsent for the retry.
    ''' </summary>
    Private Function CompleteAppointmentCommunications(ByRef _PrintedCommunicationQueues As List(Of CommunicationQueue)) As Boolean
        ' The result starts as True and becomes False on any failed merge. If the filtered set or
        ' the appointment control is missing, nothing runs and True is returned.
        Dim returnVal As Boolean = True
        If m_FilteredAppointmentCommunications IsNot Nothing AndAlso m_AppointmentCommunicationControl IsNot Nothing Then
            Dim _PhoneParticipantCommunications As New List(Of Integer)
            ' Only the checked rows of the appointment control are processed. The filtered set
            ' serves only as a guard.
            Dim _CheckedCommunications As List(Of ParticipantCommunication) = GetCheckedCommunications(m_AppointmentCommunicationControl.AppointmentCommunicationsControlList)
            For Each _ParticipantCommunication As ParticipantCommunication In _CheckedCommunications
                With _ParticipantCommunication

                    ' Reset the queued flags
                    Dim _EmailQueued As Boolean = False
                    Dim _SMSQueued As Boolean = False
                    Dim _MailQueued As Boolean = False
                    ' A value of 0 is recorded as the contact method unless an e-mail or text
                    ' actually goes out.
                    Dim _PreferredMethodOfContact As Integer = 0
                    Dim _ReportValues As New List(Of String)


                    ' Lets mailmerge up the print template
                    If .Print Then
                        Dim _print_template As CommunicationTemplate = .GetCommunicationTemplate(PreferredMethodOfContact.Print)
                        If _print_template IsNot Nothing Then
                            If Not MailMerge(_ParticipantCommunication, _print_template) Then
                                returnVal = False
                                Continue For
                            End If

                            ' The print call comes straight after the merge, so m_fd holds this
                            ' row's document and not one left from another merge.
                            PrintCommunication()

                            _PrintedCommunicationQueues.Add(_ParticipantCommunication)
                            _MailQueued = True
                        End If
                    End If

                    If .Email Then
                        ' The e-mail path needs the row's family. Without one, no e-mail or text
                        ' is sent and only print or phone can apply.
                        Dim _Family As Family = GetCommunicationFamily(_ParticipantCommunication)
                        If _Family IsNot Nothing Then
                            ' E-mail, Print and Telephone families are e-mailed when they have an
                            ' address. This matches the EmailEnabled rules set when the list was
                            ' built.
                            If _Family.PreferredMethodOfContactID = PreferredMethodOfContact.Email OrElse _Family.PreferredMethodOfContactID = PreferredMethodOfContact.Print OrElse _Family.PreferredMethodOfContactID = PreferredMethodOfContact.Telephone Then
                                If Not String.IsNullOrEmpty(_Family.EmailAddress) Then
                                    Dim _email_template As CommunicationTemplate = .GetCommunicationTemplate(PreferredMethodOfContact.Email)
                                    If _email_template IsNot Nothing Then
                                        If Not MailMerge(_ParticipantCommunication, _email_template) Then
                                            returnVal = False
                                            ' When a later merge fails after the letter was
                                            ' printed, the row is still recorded so that the print
                                            ' is not lost.
                                            If _MailQueued Then UpdateCommunicationQueue(_ParticipantCommunication, _EmailQueued, _SMSQueued, _MailQueued, _PreferredMethodOfContact, "")
                                            Continue For
                                        End If

                                        ' m_flowstring now holds the e-mail merge and replaces the
                                        ' print merge. The row's attachments go with the e-mail.
                                        Tormevo.Model.Clinic.SendEmailCommunication(m_flowstring, _Family.EmailAddress, SentByEmailAddress, _email_template.Subject, .Attachments.ToList())
                                        _EmailQueued = True
                                    End If
                                End If
                            ElseIf _Family.PreferredMethodOfContactID = PreferredMethodOfContact.SMSEmail AndAlso _Family.Telephones.Any() Then
                                Dim _email_template As CommunicationTemplate = .GetCommunicationTemplate(PreferredMethodOfContact.SMSEmail)
                                If _email_template IsNot Nothing Then
                                    If Not MailMerge(_ParticipantCommunication, _email_template) Then
                                        returnVal = False
                                        If _MailQueued Then UpdateCommunicationQueue(_ParticipantCommunication, _EmailQueued, _SMSQueued, _MailQueued, _PreferredMethodOfContact, "")
                                        Continue For
                                    End If

                                    'Send Text Message
                                    Dim _SMSes = _Family.Telephones.Where(Function(p) p.IsSMS.HasValue AndAlso p.IsSMS.Value AndAlso p.CellPhoneCarrier IsNot Nothing).ToList()
                                    For Each _SMS In _SMSes
                                        Tormevo.Model.Clinic.SendTextCommunication(m_flowstring, _SMS.Number, SentByEmailAddress, "", _SMS.CellPhoneCarrier.SMSGateway)
                                        _EmailQueued = True
                                        ' Each number is formatted for the report. For example,
                                        ' 5551234567 becomes "555-123-4567". CLng throws on a
                                        ' number that is not numeric.
                                        _ReportValues.Add(CLng(_SMS.Number).ToString("###-###-####"))
                                    Next
                                End If
                            End If

                            ' The family's preferred method is recorded only when an e-mail or
                            ' text went out.
                            If _EmailQueued Then
                                _PreferredMethodOfContact = _Family.PreferredMethodOfContact.ID
                            End If
                        End If
                    End If

                    If .Phone Then
                        _PhoneParticipantCommunications.Add(_ParticipantCommunication.ID)
                    End If


                    ' The row is recorded with its queued flags, and for texts with the numbers
                    ' joined by commas, for example "555-123-4567,555-987-6543".
                    UpdateCommunicationQueue(_ParticipantCommunication, _EmailQueued, _SMSQueued, _MailQueued, _PreferredMethodOfContact, If(_ReportValues.Any, String.Join(",", _ReportValues.ToArray), ""))
                End With
            Next

            ' The filtered set is cleared once the rows are processed. OnCompleteCommunications
            ' sets it again when a failure leaves rows unsent.
            m_FilteredAppointmentCommunications = Nothing
        End If
        Return returnVal
    End Function
#End Region

End Class
