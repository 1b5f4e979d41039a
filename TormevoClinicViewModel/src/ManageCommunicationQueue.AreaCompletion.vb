' Carries out queued communications for the family, finance, food, operations and vendor areas,
' and filters the queue list shown to the user. Each Complete…Communications routine takes the
' ticked items from its area's control and mail-merges and prints the ones marked for print. In
' the family and food areas it also emails or texts, based on the family's preferred contact
' method. Every item then goes through UpdateCommunicationQueue, which bumps the sent counters,
' saves emailed or printed items with an outcome line from BuildCommunicationOutcomeString, and
' clears the shared m_flowstring. Printed items are appended to a caller-supplied list that
' OnPrintLabelsPopup can turn into mailing labels. ApplySearchFiltersToQueueList collects queue
' items that fail the area, contact method, appointment and demographic filters and removes them
' in one step at the end.
Imports System.Collections.ObjectModel
Imports Tormevo.Model
Imports Tormevo.Model.ComparisonExtensions
Imports System.Printing
Imports System.Drawing.Printing
Imports System.Windows.Xps
Imports System.Runtime.InteropServices
Imports System.Windows.Annotations.Storage
Imports System.Windows.Documents
Imports System.Windows.Xps.Packaging
Imports System.Drawing.Text
Imports System.Linq
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports iTextSharp.text.html.simpleparser
Imports System.Web
Imports System.Net.Mail

Partial Public Class ManageCommunicationQueue
    Inherits ViewModelBase
    Implements ISavable


#Region " Private Methods "
    ''' <summary>
    ''' Loop through the selected checkboxes and complete the communications, ie mailmerge/print, send email, etc...
    ''' </summary>
    Private Sub CompleteFamilyCommunications(ByRef _PrintedCommunicationQueues As List(Of CommunicationQueue))

        Dim _IsEmailed As Boolean
        Dim _IsPhoned As Boolean
        Dim _IsPrinted As Boolean

        ' Both the filtered list and the area control must be set; if either is Nothing the whole
        ' area is skipped, so nothing is printed, sent, counted or saved.
        If m_FilteredFamilyCommunications IsNot Nothing Then
            If m_FamilyCommunicationControl IsNot Nothing Then

                ' Only items whose checkbox is ticked in the family control list are processed, as
                ' selected by GetCheckedCommunications.
                Dim _CheckedFamilyCommunications = GetCheckedCommunications(m_FamilyCommunicationControl.FamilyCommunicationsControlList)

                For Each _ParticipantCommunication In _CheckedFamilyCommunications

                    With _ParticipantCommunication
                        ' The flags, contact ID and phone list are reset for every item, so one
                        ' record's outcome never leaks into the next record's saved result.
                        _IsEmailed = False
                        _IsPhoned = False
                        _IsPrinted = False
                        ' Stays 0 unless an email or text actually goes out; the optional
                        ' parameter of UpdateCommunicationQueue also defaults to 0 for callers
                        ' that omit it.
                        Dim _PrefferedMethodOfContactID As Integer = 0
                        Dim _PhoneNumbers As New List(Of String)

                        'Do mailmerge and print for printed communications
                        If .Print Then
                            ' Printing uses the item's Print template; if the item has none,
                            ' nothing is merged or printed and the item is not added to the
                            ' printed list.
                            Dim _CommunicationTemplate = _ParticipantCommunication.GetCommunicationTemplate(PreferredMethodOfContact.Print)
                            If _CommunicationTemplate IsNot Nothing Then
                                ' The merge comes before the print call, since PrintCommunication
                                ' only sends whatever m_fd holds at that moment.
                                MailMerge(_ParticipantCommunication, _CommunicationTemplate)
                                PrintCommunication()
                                ' Only printed items land in the caller's list; when that list is
                                ' handed to OnPrintLabelsPopup, each entry that resolves to an
                                ' address becomes one mailing label.
                                _PrintedCommunicationQueues.Add(_ParticipantCommunication)
                                _IsPrinted = True
                            End If
                        End If


                        'Send emails
                        If .Email Then
                            ' If no family is returned for the item, no email or text is attempted
                            ' and _IsEmailed stays False, so the item is saved only if it was
                            ' printed.
                            Dim _Family = GetCommunicationFamily(_ParticipantCommunication)
                            If _Family IsNot Nothing Then
                                ' Email, print and telephone preferences send one email, and 5
                                ' sends texts.
                                If _Family.PreferredMethodOfContactID = PreferredMethodOfContact.Email OrElse _Family.PreferredMethodOfContactID = PreferredMethodOfContact.Print OrElse _Family.PreferredMethodOfContactID = PreferredMethodOfContact.Telephone Then 'order for email
                                    ' Families preferring Email, Print or Telephone all get the
                                    ' Email template; an empty or missing address skips the send
                                    ' without any message.
                                    If Not String.IsNullOrEmpty(_Family.EmailAddress) Then
                                        Dim _CommunicationTemplate = _ParticipantCommunication.GetCommunicationTemplate(PreferredMethodOfContact.Email)
                                        If _CommunicationTemplate IsNot Nothing Then
                                            MailMerge(_ParticipantCommunication, _CommunicationTemplate)
                                            ' m_flowstring is passed right after this item's
                                            ' merge, and the attachments are copied into a new
                                            ' list with ToList.
                                            Tormevo.Model.Clinic.SendEmailCommunication(m_flowstring, _Family.EmailAddress, SentByEmailAddress, _CommunicationTemplate.Subject, _ParticipantCommunication.Attachments.ToList)
                                            _IsEmailed = True
                                        End If
                                    End If

                                ElseIf _Family.PreferredMethodOfContactID = PreferredMethodOfContact.SMSEmail AndAlso _Family.Telephones.Any Then 'send text if configured
                                    Dim _CommunicationTemplate = _ParticipantCommunication.GetCommunicationTemplate(PreferredMethodOfContact.SMSEmail)
                                    If _CommunicationTemplate IsNot Nothing Then
                                        MailMerge(_ParticipantCommunication, _CommunicationTemplate)

                                        'Loop through each active phone set as "Use for SMS" and send a text message
                                        For Each _Phone In _Family.Telephones.Where(Function(p) p.IsSMS AndAlso p.CellPhoneCarrier IsNot Nothing).ToList
                                            ' Each qualifying phone gets its own send through its
                                            ' carrier's SMSGateway, so a family with two SMS
                                            ' phones gets two texts.
                                            Tormevo.Model.Clinic.SendTextCommunication(m_flowstring, _Phone.Number, SentByEmailAddress, "", _Phone.CellPhoneCarrier.SMSGateway)
                                            ' A sent text also sets _IsEmailed, so texts are
                                            ' counted in m_SentEmails and stored as
                                            ' CommunicationSentEmail.
                                            _IsEmailed = True
                                            ' CLng needs an all-digit number: "5551234567" becomes
                                            ' "555-123-4567", while an 11-digit "15551234567" puts
                                            ' the extra digit in the first group as
                                            ' "1555-123-4567"; a number containing dashes or
                                            ' spaces makes CLng throw. The list is later joined
                                            ' with commas and no spaces, e.g.
                                            ' "555-123-4567,555-765-4321".
                                            _PhoneNumbers.Add(CLng(_Phone.Number).ToString("###-###-####"))
                                        Next

                                    End If
                                End If

                                ' The family's preference is recorded only when something went
                                ' out, and BuildCommunicationOutcomeString uses it to choose
                                ' between "Emailed", "Texted <numbers>" and "Emailed/Texted".
                                If _IsEmailed Then _PrefferedMethodOfContactID = _Family.PreferredMethodOfContact.ID
                            End If
                        End If

                        'update communication queue
                        UpdateCommunicationQueue(_ParticipantCommunication, _IsEmailed, _IsPhoned, _IsPrinted, _PrefferedMethodOfContactID, If(_PhoneNumbers.Any, String.Join(",", _PhoneNumbers.ToArray), ""))

                    End With

                Next

                ' Clearing the filtered list means the outer Nothing check skips this area on a
                ' later call until the list is filled again.
                m_FilteredFamilyCommunications = Nothing
            End If
        End If

    End Sub
    ''' <summary>
    ''' Loop through the selected checkboxes and complete the communications, ie mailmerge/print, send email, etc...
    ''' </summary>
    Private Sub CompleteFinanceCommunications(ByRef _PrintedCommunicationQueues As List(Of CommunicationQueue))

        Dim _IsEmailed As Boolean
        Dim _IsPhoned As Boolean
        Dim _IsPrinted As Boolean

        ' Same gate as the family path: both the filtered finance list and its control must exist.
        If m_FilteredFinanceCommunications IsNot Nothing Then
            If m_FinanceCommunicationControl IsNot Nothing Then

                ' Only the ticked finance items are processed.
                Dim _CheckedFinanceCommunications = GetCheckedCommunications(m_FinanceCommunicationControl.FinanceCommunicationsControlList)

                For Each _ParticipantCommunication In _CheckedFinanceCommunications

                    With _ParticipantCommunication
                        ' Only the print flag can become True in this routine, so finance items
                        ' are counted and saved only when printed; the other two flags stay False.
                        _IsEmailed = False
                        _IsPhoned = False
                        _IsPrinted = False

                        'Do mailmerge and print for printed communications
                        If .Print Then
                            ' No Print template means no merge, no print and no label entry for
                            ' this item.
                            Dim _CommunicationTemplate = _ParticipantCommunication.GetCommunicationTemplate(PreferredMethodOfContact.Print)
                            If _CommunicationTemplate IsNot Nothing Then
                                MailMerge(_ParticipantCommunication, _CommunicationTemplate)
                                PrintCommunication()
                                ' The item joins the caller's printed list, which is what the
                                ' mailing label popup builds from.
                                _PrintedCommunicationQueues.Add(_ParticipantCommunication)
                                _IsPrinted = True
                            End If
                        End If


                        'Send emails
                        If .Email Then


                        End If


                        'update communication queue
                        UpdateCommunicationQueue(_ParticipantCommunication, _IsEmailed, _IsPhoned, _IsPrinted)

                    End With

                Next
                ' Resetting the filtered list makes the next call skip the finance area until it
                ' is repopulated.
                m_FilteredFinanceCommunications = Nothing
            End If
        End If

    End Sub
    ''' <summary>
    ''' Loop through the selected checkboxes and complete the communications, ie mailmerge/print, send email, etc...
    ''' </summary>
    Private Sub CompleteFoodCommunications(ByRef _PrintedCommunicationQueues As List(Of CommunicationQueue))

        Dim _IsEmailed As Boolean
        Dim _IsPhoned As Boolean
        Dim _IsPrinted As Boolean

        ' Both the filtered food list and the food control are required; otherwise nothing in this
        ' area runs.
        If m_FilteredFoodCommunications IsNot Nothing Then
            If m_FoodCommunicationControl IsNot Nothing Then

                ' Collects IDs from every ticked item marked for phone, so the autodialer is
                ' called once for the whole batch after the loop instead of once per item.
                Dim _FamilyIDsToCall As New List(Of Integer)

                ' Only the ticked food items are processed.
                Dim _CheckedFoodCommunications = GetCheckedCommunications(m_FoodCommunicationControl.FoodCommunicationsControlList)

                For Each _ParticipantCommunication In _CheckedFoodCommunications

                    With _ParticipantCommunication
                        _IsEmailed = False
                        _IsPhoned = False
                        _IsPrinted = False
                        Dim _PrefferedMethodOfContactID As Integer = 0
                        ' Formatted SMS numbers for this item only; they end up in the saved
                        ' outcome text when the family prefers texting.
                        Dim _PhoneNumbers As New List(Of String)

                        'Do mailmerge and print for printed communications
                        If .Print Then
                            ' Printing follows the same rule as the other areas: without a Print
                            ' template the item is neither printed nor added to the printed list.
                            Dim _CommunicationTemplate = _ParticipantCommunication.GetCommunicationTemplate(PreferredMethodOfContact.Print)
                            If _CommunicationTemplate IsNot Nothing Then
                                ' The merge runs first because PrintCommunication prints the
                                ' current m_fd.
                                MailMerge(_ParticipantCommunication, _CommunicationTemplate)
                                PrintCommunication()
                                _PrintedCommunicationQueues.Add(_ParticipantCommunication)
                                _IsPrinted = True
                            End If
                        End If

                        'Send emails if preferred method of contact is email
                        If .Email Then
                            ' Email and text handling matches the family path; without a family,
                            ' _IsEmailed stays False.
                            Dim _Family = GetCommunicationFamily(_ParticipantCommunication)
                            If _Family IsNot Nothing Then
                                ' Email, print and telephone preferences send an email, and 5
                                ' is text.
                                If _Family.PreferredMethodOfContactID = PreferredMethodOfContact.Email OrElse _Family.PreferredMethodOfContactID = PreferredMethodOfContact.Print OrElse _Family.PreferredMethodOfContactID = PreferredMethodOfContact.Telephone Then  'order for email
                                    ' Email, Print and Telephone preferences all receive the Email
                                    ' template, and only when an address is present.
                                    If Not String.IsNullOrEmpty(_Family.EmailAddress) Then
                                        Dim _CommunicationTemplate = _ParticipantCommunication.GetCommunicationTemplate(PreferredMethodOfContact.Email)
                                        If _CommunicationTemplate IsNot Nothing Then
                                            MailMerge(_ParticipantCommunication, _CommunicationTemplate)
                                            ' m_flowstring is passed after this item's merge; it
                                            ' is cleared once UpdateCommunicationQueue finishes
                                            ' the item.
                                            Tormevo.Model.Clinic.SendEmailCommunication(m_flowstring, _Family.EmailAddress, SentByEmailAddress, _CommunicationTemplate.Subject, _ParticipantCommunication.Attachments.ToList)
                                            _IsEmailed = True
                                        End If
                                    End If

                                ElseIf _Family.PreferredMethodOfContactID = PreferredMethodOfContact.SMSEmail AndAlso _Family.Telephones.Any Then 'send text if configured
                                    Dim _CommunicationTemplate = _ParticipantCommunication.GetCommunicationTemplate(PreferredMethodOfContact.SMSEmail)
                                    If _CommunicationTemplate IsNot Nothing Then
                                        MailMerge(_ParticipantCommunication, _CommunicationTemplate)

                                        'Loop through each active phone set as "Use for SMS" and send a text message
                                        For Each _Phone In _Family.Telephones.Where(Function(p) p.IsSMS AndAlso p.CellPhoneCarrier IsNot Nothing).ToList
                                            Tormevo.Model.Clinic.SendTextCommunication(m_flowstring, _Phone.Number, SentByEmailAddress, "", _Phone.CellPhoneCarrier.SMSGateway)
                                            ' A text counts as emailed for the counters and the
                                            ' saved CommunicationSentEmail field.
                                            _IsEmailed = True
                                            ' CLng needs digits only, e.g. "5551234567" gives
                                            ' "555-123-4567"; dashes or spaces in the stored
                                            ' number make it throw.
                                            _PhoneNumbers.Add(CLng(_Phone.Number).ToString("###-###-####"))
                                        Next

                                    End If
                                End If

                                ' The recorded preference decides the outcome wording, e.g.
                                ' SMSEmail gives "Texted 555-123-4567".
                                If _IsEmailed Then _PrefferedMethodOfContactID = _Family.PreferredMethodOfContact.ID
                            End If
                        End If

                        'Set family ID to call in a list to be passed to queue
                        If .Phone Then _FamilyIDsToCall.Add(.ID)


                        'update communication queue
                        UpdateCommunicationQueue(_ParticipantCommunication, _IsEmailed, _IsPhoned, _IsPrinted, _PrefferedMethodOfContactID, If(_PhoneNumbers.Any, String.Join(",", _PhoneNumbers.ToArray), ""))

                    End With

                Next

                ' One AutodialProcess call covers every item with .Phone set, under the selected
                ' state agency, so m_SelectedStateAgency must be set whenever any phone item
                ' exists. _IsPhoned is never set here, so phone-only items are neither counted nor
                ' saved by UpdateCommunicationQueue.
                If _FamilyIDsToCall.Any Then Tormevo.Model.Clinic.AutodialProcess(m_SelectedStateAgency.ID, _FamilyIDsToCall)
                ' Clearing the filtered list stops a repeat call from reprocessing or redialing
                ' these items until the list is refilled.
                m_FilteredFoodCommunications = Nothing
            End If
        End If

    End Sub
    ''' <summary>
    ''' Loop through the selected checkboxes and complete the communications, ie mailmerge/print, send email, etc...
    ''' </summary>
    Private Sub CompleteOperationsCommunications(ByRef _PrintedCommunicationQueues As List(Of CommunicationQueue))

        Dim _IsEmailed As Boolean
        Dim _IsPhoned As Boolean
        Dim _IsPrinted As Boolean

        ' Both the filtered operations list and its control must exist for anything to run.
        If m_FilteredOperationsCommunications IsNot Nothing Then
            If m_OperationsCommunicationControl IsNot Nothing Then

                ' Only the ticked operations items are processed.
                Dim _CheckedOperationsCommunications = GetCheckedCommunications(m_OperationsCommunicationControl.OperationsCommunicationsControlList)

                For Each _ParticipantCommunication In _CheckedOperationsCommunications

                    With _ParticipantCommunication
                        _IsEmailed = False
                        _IsPhoned = False
                        ' Only the print flag can turn True in this routine, so an operations item
                        ' is saved only when printed.
                        _IsPrinted = False

                        'Do mailmerge and print for printed communications
                        If .Print Then
                            ' A missing Print template skips the merge, the print and the label
                            ' entry.
                            Dim _CommunicationTemplate = _ParticipantCommunication.GetCommunicationTemplate(PreferredMethodOfContact.Print)
                            If _CommunicationTemplate IsNot Nothing Then
                                MailMerge(_ParticipantCommunication, _CommunicationTemplate)
                                PrintCommunication()
                                ' Printed operations items feed the same caller list used for
                                ' mailing labels.
                                _PrintedCommunicationQueues.Add(_ParticipantCommunication)
                                _IsPrinted = True
                            End If
                        End If


                        'Send emails
                        If .Email Then
                            Dim _CommunicationTemplate = _ParticipantCommunication.GetCommunicationTemplate(PreferredMethodOfContact.Email)

                        End If


                        'update communication queue
                        UpdateCommunicationQueue(_ParticipantCommunication, _IsEmailed, _IsPhoned, _IsPrinted)

                    End With

                Next
                ' Resetting the filtered list makes later calls skip operations until it is
                ' repopulated.
                m_FilteredOperationsCommunications = Nothing
            End If
        End If

    End Sub

    ''' <summary>
    ''' Loop through the selected checkboxes and complete the communications, ie mailmerge/print, send email, etc...
    ''' </summary>
    Private Sub CompleteVendorCommunications(ByRef _PrintedCommunicationQueues As List(Of CommunicationQueue))

        Dim _IsEmailed As Boolean
        Dim _IsPhoned As Boolean
        Dim _IsPrinted As Boolean

        ' Both the filtered vendor list and its control are required.
        If m_FilteredVendorCommunications IsNot Nothing Then
            If m_VendorCommunicationControl IsNot Nothing Then

                ' Only the ticked vendor items are processed.
                Dim _CheckedVendorCommunications = GetCheckedCommunications(m_VendorCommunicationControl.VendorCommunicationsControlList)

                For Each _ParticipantCommunication In _CheckedVendorCommunications

                    With _ParticipantCommunication
                        _IsEmailed = False
                        _IsPhoned = False
                        ' Only printing can mark a vendor item as done, so vendor items are saved
                        ' only when printed.
                        _IsPrinted = False

                        'Do mailmerge and print for printed communications
                        If .Print Then
                            If .Print Then
                                ' Without a Print template the vendor item is neither printed nor
                                ' added to the label list.
                                Dim _CommunicationTemplate = _ParticipantCommunication.GetCommunicationTemplate(PreferredMethodOfContact.Print)
                                If _CommunicationTemplate IsNot Nothing Then
                                    MailMerge(_ParticipantCommunication, _CommunicationTemplate)
                                    PrintCommunication()
                                    ' Vendor records added here are labeled by OnPrintLabelsPopup
                                    ' only if they carry one of the family, individual, clinic or
                                    ' local agency IDs it checks.
                                    _PrintedCommunicationQueues.Add(_ParticipantCommunication)
                                    _IsPrinted = True
                                End If
                            End If
                        End If


                        'Send emails
                        If .Email Then


                        End If


                        'update communication queue
                        UpdateCommunicationQueue(_ParticipantCommunication, _IsEmailed, _IsPhoned, _IsPrinted)

                    End With

                Next
                ' Clearing the filtered list stops later calls from reprocessing vendor items
                ' until it is refilled.
                m_FilteredVendorCommunications = Nothing
            End If
        End If

    End Sub

    ''' <summary>
    ''' Prints the current flow document in m_fd through the dialog held in m_prntDialog, using its
    ''' paginator.
    ''' </summary>
    Private Sub PrintCommunication()

        ' When m_fd is Nothing, nothing is sent to the printer and no error is raised.
        If m_fd IsNot Nothing Then

            ' Send print job to print server 
            m_prntDialog.PrintDocument(CType(m_fd, IDocumentPaginatorSource).DocumentPaginator, "A Flow Document")
        End If

    End Sub

    ''' <summary>
    ''' Builds one mailing label per printed record that resolves to an address and opens the label
    ''' popup when at least one label exists.
    ''' </summary>
    Private Sub OnPrintLabelsPopup(ByRef _PrintedCommunicationQueues As List(Of CommunicationQueue))

        Dim _MailingLabels As List(Of MailingLabel)
        Dim _LabelAddress As BaseMailingAddress
        ' Labels are built only when PrintMailingLabelsYN equals "Yes" exactly; any other value
        ' skips label creation and the popup.
        If PrintMailingLabelsYN = "Yes" Then
            '1. Get check box selection from user.
            '2. If Yes, 
            '   a. Create mailing label list using _PrintedCommunicationQueue.
            '   b. _MailingLBAddressList will be pass to the PrintLabelsPopup thru PrintLables.vb.
            '   c. PopUp Print Label Popup and update the menu status bar (back in PrintLabels.vb).
            '3. Else If No to checkbox, skip the creation of the mailing label, do not pop up the Print Label window, 
            '   update the status bar.
            _MailingLabels = New List(Of MailingLabel)
            ' Records are checked in a fixed order: family or individual first, then clinic, then
            ' local agency, so a record with both a FamilyID and a ClinicID is labeled as a
            ' family.
            For Each CommunicationRecord In _PrintedCommunicationQueues
                Dim _Family As Family
                With CommunicationRecord
                    ' Family labels are addressed to ParentGuardian1 by first and last name, with
                    ' Name and ContactTitle left empty.
                    If .FamilyID.HasValue OrElse .IndividualID.HasValue Then
                        _Family = GetCommunicationFamily(CommunicationRecord)
                        If _Family IsNot Nothing Then
                            ' The family's mailing address is used only when the family marks it
                            ' as different and it exists; otherwise the physical address is used,
                            ' and with neither address no label is added.
                            If _Family.IsMailingAddressDifferent AndAlso _Family.MailingAddress IsNot Nothing Then
                                _LabelAddress = _Family.MailingAddress
                                _MailingLabels.Add(New MailingLabel With
                                     {.MailingAddress = _LabelAddress,
                                     .Name = String.Empty,
                                     .ContactLastName = _Family.ParentGuardian1.LastName,
                                     .ContactFirstName = _Family.ParentGuardian1.FirstName,
                                     .ContactTitle = String.Empty})
                            ElseIf _Family.PhysicalAddress IsNot Nothing Then
                                _LabelAddress = _Family.PhysicalAddress
                                _MailingLabels.Add(New MailingLabel With
                                    {.MailingAddress = _LabelAddress,
                                    .Name = String.Empty,
                                    .ContactLastName = _Family.ParentGuardian1.LastName,
                                    .ContactFirstName = _Family.ParentGuardian1.FirstName,
                                    .ContactTitle = String.Empty})
                            End If
                        End If
                    ' Clinic labels put the trimmed clinic name in ContactLastName, leave the
                    ' first name empty, and prefer the current mailing address over the current
                    ' physical one.
                    ElseIf .ClinicID.HasValue OrElse .FamilyID.HasValue OrElse .IndividualID.HasValue Then
                        Dim _Clinic As Tormevo.Model.Clinic
                        _Clinic = GetCommunicationClinic(CommunicationRecord)
                        ' A clinic with neither current address produces no label.
                        If _Clinic.CurrentMailingAddress IsNot Nothing Then
                            _LabelAddress = _Clinic.CurrentMailingAddress
                            _MailingLabels.Add(New MailingLabel With
                                {.MailingAddress = _LabelAddress,
                                .Name = String.Empty,
                                .ContactLastName = _Clinic.ClinicName.Trim,
                                .ContactFirstName = String.Empty,
                                .ContactTitle = String.Empty})
                        ElseIf _Clinic.CurrentPhysicalAddress IsNot Nothing Then
                            _LabelAddress = _Clinic.CurrentPhysicalAddress
                            _MailingLabels.Add(New MailingLabel With
                                {.MailingAddress = _LabelAddress,
                                .Name = String.Empty,
                                .ContactLastName = _Clinic.ClinicName.Trim,
                                .ContactFirstName = String.Empty,
                                .ContactTitle = String.Empty})
                        End If
                    ' Local agency labels use the Address inside the agency's mailing or physical
                    ' address object, mailing first, with the trimmed agency name as the contact
                    ' last name.
                    ElseIf .LocalAgencyID.HasValue Then
                        Dim _LocalAgency As LocalAgency = GetCommunicationLocalAgency(CommunicationRecord)
                        If _LocalAgency.MailingAddress IsNot Nothing Then
                            _MailingLabels.Add(New MailingLabel With
                                {.MailingAddress = _LocalAgency.MailingAddress.Address,
                                .Name = String.Empty,
                                .ContactLastName = _LocalAgency.LocalAgencyName.Trim,
                                .ContactFirstName = String.Empty,
                                .ContactTitle = String.Empty})
                        ElseIf _LocalAgency.PhysicalAddress IsNot Nothing Then
                            _MailingLabels.Add(New MailingLabel With
                                {.MailingAddress = _LocalAgency.PhysicalAddress.Address,
                                .Name = String.Empty,
                                .ContactLastName = _LocalAgency.LocalAgencyName.Trim,
                                .ContactFirstName = String.Empty,
                                .ContactTitle = String.Empty})
                        End If
                    End If
                End With
            Next

            ' With no labels built, the popup is not shown at all.
            If _MailingLabels.Any Then
                ' The popup receives the labels plus a new, empty CommunicationQueue instance,
                ' then is opened by setting ShowPopup.
                PrintLabels = New PrintLabels(_MailingLabels, (New CommunicationQueue))
                PrintLabels.ShowPopup = True
            End If
        End If

    End Sub
    ''' <summary>
    ''' Posts the vendor "mailing labels completed" status text when the label popup closes.
    ''' </summary>
    Private Sub OnPrintLabelsPopupClosed()
        PostStatusMessage(StringTable.Vendor.Communication.PrintMailingLabelsCompleted)
    End Sub


    ''' <summary>
    ''' Records one processed item: updates the sent counters, and if the item was emailed or
    ''' printed, stores a copy with the sent details and outcome text. Returns whether that save
    ''' succeeded, and False when nothing was saved.
    ''' </summary>
    Private Function UpdateCommunicationQueue(ByRef _ParticipantCommunication As ParticipantCommunication,
                                              _IsEmailed As Boolean,
                                              _IsPhoned As Boolean,
                                              _IsPrinted As Boolean,
                                              Optional _PrefferedMethodOfContactID As Integer = Nothing,
                                              Optional _PhoneNumbers As String = "") As Boolean

        ' A fresh queue record is filled from the participant item, so the saved object is
        ' separate from the one shown in the list.
        Dim _CommunicationQueue As New CommunicationQueue

        ' Counters are updated for every item, even when nothing is saved below.
        UpdateCommunicationSentCounts(_IsEmailed, _IsPhoned, _IsPrinted)

        Dim _IsSaved As Boolean
        ' Phone-only or untouched items skip the save, so their queue records stay unsent.
        If _IsEmailed OrElse _IsPrinted Then

            'Update Participant Communication 
            _ParticipantCommunication.CommunicationSent = True

            'Copy _ParticipantCommunication back to _CommunicationQueue
            _ParticipantCommunication.CopyValuesTo(_CommunicationQueue)

            'Re-Set Communication Sent Details on Communication Queue Item
            _CommunicationQueue.CommunicationSent = True
            ' These sent fields are set after CopyValuesTo so that values copied from the
            ' participant item cannot overwrite them.
            _CommunicationQueue.CommunicationSentDate = TormevoDate.Today
            _CommunicationQueue.CommunicationSentEmail = _IsEmailed
            _CommunicationQueue.CommunicationSentMail = _IsPrinted
            _CommunicationQueue.CommunicationSentPhone = _IsPhoned
            ' This is only reached when the item was emailed or printed, so the outcome text
            ' always starts with a method such as "Mailed".
            _CommunicationQueue.AutoDialerCallOutcome = BuildCommunicationOutcomeString(_ParticipantCommunication, _IsPrinted, _IsEmailed, _PrefferedMethodOfContactID, _PhoneNumbers)

            'Commit update to the database
            _IsSaved = CommunicationQueue.AddOrUpdateToCommunicationQueueResults(_CommunicationQueue, m_flowstring)

        End If

        ' m_flowstring is cleared after every item, saved or not, so one item's merged text cannot
        ' reach the next item's send or save.
        m_flowstring = ""
        Return _IsSaved
    End Function

    ''' <summary>
    ''' Will filter the list of queue items based on incoming partcipant criteria.
    ''' </summary>
    Private Sub ApplySearchFiltersToQueueList(ByRef _CommunicationQueueList As ObservableCollection(Of CommunicationQueue))

        ' Items to drop are gathered first and removed after the loop, because removing from a
        ' collection while enumerating it with For Each throws.
        Dim _ItemsToRemove As New List(Of CommunicationQueue)

        'Get the selected communication methods
        Dim _SelectedCommunicationMethods = GetSelectedCommunicationMethods()

        'Take current appointment list and run through parse
        If IsAppointmentFilter Then BuildListOfAppointments(_CommunicationQueueList)

        ' Each item is checked against four filter groups in order; the first group can skip the
        ' rest with Continue For, while later groups only mark the item for removal.
        For Each _CQ In _CommunicationQueueList

            'Save this communication queue item to a new class instance for execution
            Dim _LookupCommunicationQueue As CommunicationQueue = _CQ

            'Create object variables used by the loop below
            Dim _Family As Family = Nothing
            ' _Family and _Individual are cleared for every item and cached across groups 2 and 4,
            ' so each lookup runs at most once per item.
            Dim _Individual As Individual = Nothing


            'Run FilterBy Area if that has been selected
            Dim _FunctionalArea = GetFunctionalAreaName(_LookupCommunicationQueue)

            '1.) Only display if family level communication queue, or no other participant filters are selected (appointment,communication method, or demographics)
            If IsFamilyFilter Then
                ' With the family filter on, only items whose functional area is named
                ' "Appointment" or "Family" are kept; the name comes from GetFunctionalAreaName.
                If Not _FunctionalArea = "Appointment" AndAlso Not _FunctionalArea = "Family" Then
                    If Not _ItemsToRemove.Contains(_LookupCommunicationQueue) Then _ItemsToRemove.Add(_LookupCommunicationQueue)
                    Continue For
                End If
            ElseIf IsAppointmentFilter AndAlso Not _FunctionalArea = "Appointment" Then
                ' With only the appointment filter on, anything outside the "Appointment" area is
                ' dropped before the other checks run.
                If Not _ItemsToRemove.Contains(_LookupCommunicationQueue) Then _ItemsToRemove.Add(_LookupCommunicationQueue)
                Continue For
            End If


            '2.) Only display if family level communication queue record has a preffered method of contact within our list of selected filters
            If IsCommunicationMethodFilter AndAlso (_LookupCommunicationQueue.FamilyID IsNot Nothing OrElse _LookupCommunicationQueue.IndividualID IsNot Nothing) Then
                ' This group applies only to items tied to a family or individual, and only when
                ' at least one communication method is selected; selecting none disables it.
                If Not _ItemsToRemove.Contains(_LookupCommunicationQueue) AndAlso _SelectedCommunicationMethods.Any Then
                    'Set family object variable if not already set
                    If _Family Is Nothing AndAlso _LookupCommunicationQueue.FamilyID IsNot Nothing Then
                        ' The family comes from m_AllFamilies by FamilyID, or else from the
                        ' individual's own Family.
                        _Family = m_AllFamilies.Where(Function(f) f.ID = _LookupCommunicationQueue.FamilyID).FirstOrDefault
                    ElseIf _Family Is Nothing AndAlso _LookupCommunicationQueue.IndividualID IsNot Nothing Then
                        _Individual = Family.GetIndividual(_LookupCommunicationQueue.IndividualID)
                        _Family = _Individual.Family
                    End If
                    ' The item is dropped when the family's preferred contact method ID is not
                    ' among the selected methods.
                    If Not _SelectedCommunicationMethods.Contains(_Family.PreferredMethodOfContact.ID) Then If Not _ItemsToRemove.Contains(_LookupCommunicationQueue) Then _ItemsToRemove.Add(_LookupCommunicationQueue)
                End If
            End If


            '3.) Only display if the appointment falls within the date range defined in the filters
            If IsAppointmentFilter AndAlso _FunctionalArea = "Appointment" Then

                ' Items already marked for removal skip the appointment lookup entirely.
                If Not _ItemsToRemove.Contains(_LookupCommunicationQueue) Then

                    ' The appointment is matched on the queue item's ParentID.
                    Dim _Appointment = m_AllAppointments.Where(Function(a) a.ID = _LookupCommunicationQueue.ParentID).FirstOrDefault

                    'First make sure appointment date falls within dateranged filters
                    If m_AppointmentStartDate.HasValue AndAlso m_AppointmentEndDate.HasValue AndAlso (_Appointment.ScheduledDate < m_AppointmentStartDate OrElse _Appointment.ScheduledDate > m_AppointmentEndDate) Then
                        ' The range is applied only when both dates are set, and its ends are
                        ' inclusive: an appointment scheduled exactly on the start or end value is
                        ' kept.
                        If Not _ItemsToRemove.Contains(_LookupCommunicationQueue) Then _ItemsToRemove.Add(_LookupCommunicationQueue)
                    End If

                    'Second check appointment type to make sure it matches any selected type
                    If m_SelectedAppointmentType IsNot Nothing AndAlso Not m_SelectedAppointmentType.ID = _Appointment.AppointmentTypeID Then
                        ' A selected appointment type must match the appointment's
                        ' AppointmentTypeID; with no type selected, every type passes.
                        If Not _ItemsToRemove.Contains(_LookupCommunicationQueue) Then _ItemsToRemove.Add(_LookupCommunicationQueue)
                    End If

                    'Third check template type to make sure it matches any selected type
                    If m_SelectedTemplateType IsNot Nothing AndAlso m_SelectedTemplateType.ID <> _LookupCommunicationQueue.ctCommunicationTemplateTypeID Then
                        ' A selected template type must match the queue item's
                        ' ctCommunicationTemplateTypeID; with none selected, every template
                        ' passes.
                        If Not _ItemsToRemove.Contains(_LookupCommunicationQueue) Then _ItemsToRemove.Add(_LookupCommunicationQueue)
                    End If

                End If
            End If


            '4.) Only display if demographic selection meets any filter criteria
            If IsFamilyFilter AndAlso (_FunctionalArea = "Appointment" OrElse _FunctionalArea = "Family") Then
                ' The demographic checks run only for family or appointment items that are not
                ' already marked.
                If Not _ItemsToRemove.Contains(_LookupCommunicationQueue) Then

                    'Filter by family wic id
                    If Not String.IsNullOrEmpty(m_FamilyWicID) Then
                        'Set family object variable if not already set
                        If _Family Is Nothing AndAlso _LookupCommunicationQueue.FamilyID IsNot Nothing Then
                            _Family = m_AllFamilies.Where(Function(f) f.ID = _LookupCommunicationQueue.FamilyID).FirstOrDefault
                        ElseIf _Family Is Nothing AndAlso _LookupCommunicationQueue.IndividualID IsNot Nothing Then
                            _Individual = Family.GetIndividual(_LookupCommunicationQueue.IndividualID)
                            _Family = _Individual.Family
                        End If
                        ' The WIC ID check is a case-insensitive substring match against the
                        ' trimmed filter, so " 12 " keeps a family whose WicId is "A1234"; if no
                        ' family is found, the item is kept.
                        If _Family IsNot Nothing AndAlso Not _Family.WicId.ToLower.Contains(m_FamilyWicID.Trim.ToLower) Then
                            If Not _ItemsToRemove.Contains(_LookupCommunicationQueue) Then _ItemsToRemove.Add(_LookupCommunicationQueue)
                        End If
                    End If

                    'Filter by individual last name.
                    If Not String.IsNullOrEmpty(m_LastName) Then
                        'Set individual object variable if not already set
                        If _Individual Is Nothing AndAlso _LookupCommunicationQueue.IndividualID IsNot Nothing Then
                            _Individual = Family.GetIndividual(_LookupCommunicationQueue.IndividualID)
                        End If
                        ' The last name check is a case-insensitive prefix match, so " smi " keeps
                        ' "Smith" but not "Goldsmith"; items without an IndividualID have no
                        ' individual and pass this check.
                        If _Individual IsNot Nothing AndAlso Not _Individual.LastName.ToLower.StartsWith(m_LastName.Trim.ToLower) Then
                            If Not _ItemsToRemove.Contains(_LookupCommunicationQueue) Then _ItemsToRemove.Add(_LookupCommunicationQueue)
                        End If
                    End If

                End If
            End If

        Next

        ' Removal targets m_CommunicationQueue, whatever list was passed in. Afterwards, with the
        ' appointment filter off, the appointment list is rebuilt from the filtered queue; with it
        ' on, it was already built from the incoming list before the loop.
        If _ItemsToRemove.Any Then m_CommunicationQueue.RemoveRange(_ItemsToRemove)

        'Rebuild the master list of appointments used by the appointments grid
        If Not IsAppointmentFilter Then BuildListOfAppointments(m_CommunicationQueue)

    End Sub

    ''' <summary>
    ''' Resolves an item's functional area name in two steps: the item's CommunicationTypeID gives a
    ''' communication type, and that type's CommunicationFunctionalAreaID gives the area.
    ''' </summary>
    Private Function GetFunctionalAreaName(_CommunicationQueue As CommunicationQueue) As String
        'Run FilterBy Area if that has been selected
        Dim _CommunicationTypeID = _CommunicationQueue.CommunicationTypeID
        ' First throws if the type ID is missing from m_AllCommunicationTypes, so every queue item
        ' must reference a loaded type.
        Dim _CommunicationType = m_AllCommunicationTypes.Where(Function(c) c.ID = _CommunicationTypeID).First
        Dim _CommunicationFunctionalAreaID = _CommunicationType.CommunicationFunctionalAreaID
        ' Likewise, the type's area must exist in m_AllFunctionalAreas or First throws.
        Dim _CommunicationFunctionalArea = m_AllFunctionalAreas.Where(Function(f) f.ID = _CommunicationFunctionalAreaID).First
        Return _CommunicationFunctionalArea.Name
    End Function

    ''' <summary>
    ''' Adds at most one to a single counter per item, with printing taking precedence over email
    ''' and email over phone.
    ''' </summary>
    Private Sub UpdateCommunicationSentCounts(_IsEmailed As Boolean, _IsPhoned As Boolean, _IsPrinted As Boolean)
        'Adjust the sent counts
        If _IsPrinted Then
            ' An item that was both printed and emailed adds only to m_SentMails.
            m_SentMails += 1
        ElseIf _IsEmailed Then
            m_SentEmails += 1
        ElseIf _IsPhoned Then
            m_SentToPhones += 1
        End If
    End Sub

    ''' <summary>
    ''' Builds the outcome text stored in AutoDialerCallOutcome from how the item was sent and
    ''' today's date.
    ''' </summary>
    Private Function BuildCommunicationOutcomeString(_ParticipantCommunication As ViewModel.ManageCommunicationQueue.ParticipantCommunication, _IsPrinted As Boolean, _IsEmailed As Boolean, _PrefferedMethodOfContactID As Integer, _PhoneNumbers As String) As String
        Dim _AutoDialerCallOutcome As String = ""
        Dim _CommunicationMethod As String = ""
        ' Printing wins, so an item that was both printed and emailed reads "Mailed".
        If _IsPrinted Then
            _CommunicationMethod = "Mailed"
        ElseIf _IsEmailed Then
            ' For an emailed item the wording follows the preference ID passed in: Email gives
            ' "Emailed", SMSEmail gives "Texted" plus the comma-joined numbers, and any other
            ' value, including 0 from callers that omit it, gives "Emailed/Texted".
            If _PrefferedMethodOfContactID = PreferredMethodOfContact.Email Then
                _CommunicationMethod = "Emailed"
            ElseIf _PrefferedMethodOfContactID = PreferredMethodOfContact.SMSEmail Then
                ' E.g. two SMS phones give "Texted 555-123-4567,555-765-4321".
                _CommunicationMethod = $"Texted {_PhoneNumbers}"
            Else
                _CommunicationMethod = "Emailed/Texted"
            End If
        End If


        'Set the AutoDialerCallOutcom with dynamic text based on communication type
        If _ParticipantCommunication.CommunicationTypeID < 5 Then
            ' When CommunicationTypeID is below 5, the template type is inserted before the
            ' communication type, e.g. "Mailed on <today's short date> for <TemplateType>
            ' <CommunicationType>"; from 5 upward only the communication type follows "for".
            _AutoDialerCallOutcome = $"{_CommunicationMethod} on {TormevoDate.Today.ToShortDateString} for {_ParticipantCommunication.TemplateType} {_ParticipantCommunication.CommunicationType}"
        Else
            _AutoDialerCallOutcome = $"{_CommunicationMethod} on {TormevoDate.Today.ToShortDateString} for {_ParticipantCommunication.CommunicationType}"
        End If

        Return _AutoDialerCallOutcome
    End Function

    Private Function GetName(value As Model.PreferredMethodOfContact) As String
        ' Looks up the configured contact method with this ID and returns its Name; First throws
        ' if no configured method has that ID.
        Return Tormevo.Model.Configuration.Current.PreferredMethodsOfContact.Where(Function(p) p.ID = value).First.Name
    End Function

#End Region


End Class
