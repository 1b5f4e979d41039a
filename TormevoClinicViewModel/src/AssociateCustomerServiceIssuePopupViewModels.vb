' Builds the popup that lets the user link the current customer service issue to another issue
' with the same reporter and subject. The constructor reads the parent
' CreateCustomerServiceIssue's model and reduces the complainer and complainee to one identifying
' value each. It then asks the model layer for matching issues and wraps every match except the
' current issue in a CustomerServiceIssueVMToBeRelated row with display text. Each row's
' IsSelected setter raises ClearValidation, which clears this popup's selection error. Saving
' checks that a row is chosen, writes its ID as the related ID inside a TransactionScope, and
' closes the popup.
Imports System.ComponentModel
Imports Tormevo.Common
Imports Tormevo.Common.Utility
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Clinic.ViewModel.Lookup.CustomerServiceIssueStatus
Imports System.Transactions

Public Class AssociateCustomerServiceIssuePopup
    Inherits ViewModelBase

#Region "Field Declarations"
    ''' <summary>
    ''' Backs ShowPopup; setting it to False is how both save and cancel close the popup.
    ''' </summary>
    Private m_ShowPopup As Boolean
    ''' <summary>
    ''' The issue being edited, taken from the parent view model; OnSave writes the chosen related
    ''' ID into this object and persists it.
    ''' </summary>
    Private m_CustomerServiceIssueModel As Tormevo.Model.CustomerServiceIssue
    'Reported By
    Private m_ReportedByFamilyID As Nullable(Of Integer)
    Private m_ReportedByVendorID As Nullable(Of Integer)
    Private m_ReportedByWICStaffID As Nullable(Of Integer)
    Private m_ReportedByOther As String
    ''' <summary>
    ''' True only when the issue has no complainer record at all.
    ''' </summary>
    Private m_ReportedByAnonymouse As Boolean
    'Reporte About
    Private m_ReportedAboutFamilyID As Nullable(Of Integer)
    Private m_ReportedAboutVendorID As Nullable(Of Integer)
    Private m_ReportedAboutWICStaffID As Nullable(Of Integer)
    Private m_ReportedAboutOther As String
    Private m_ReportedAboutPolicyAndProcedure As String
    Private m_ReportedAboutStateID As Nullable(Of Integer)
    Private m_ReportedAboutLocalAgencyID As Nullable(Of Integer)
    Private m_ReportedAboutClinicID As Nullable(Of Integer)

    ''' <summary>
    ''' Set in Initialize from whether any rows remain once the current issue is excluded; stays
    ''' False when the search returns nothing.
    ''' </summary>
    Private m_IsIssueAvailable As Boolean
    ''' <summary>
    ''' The related ID the issue had when the popup opened; OnSave uses it to tell an unchanged
    ''' choice, a reassociation and a first association apart.
    ''' </summary>
    Private m_OriginalAssociatedID As Nullable(Of Integer)
    ''' <summary>
    ''' The parent view model. It supplies the issue model and the state agency, local agency and
    ''' clinic lists used for display text, and it is told to refresh its associate button after a
    ''' first association.
    ''' </summary>
    Private m_CustomerServiceIssueVM As CreateCustomerServiceIssue
#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Text the view can show when there are no issues to associate.
    ''' </summary>
    Public ReadOnly Property NoCustomerServiceIssueMessage As String
        Get
            Return StringTable.CustomerServiceIssue.InformationalMessages.NoCustomerServiceIssueMessage
        End Get
    End Property

    ''' <summary>
    ''' Read-only; its change notice is raised from Initialize as rows are built.
    ''' </summary>
    Public ReadOnly Property IsIssueAvailable As Boolean
        Get
            Return m_IsIssueAvailable
        End Get
    End Property

    ''' <summary>
    ''' Raises a change notice so the bound popup opens or closes.
    ''' </summary>
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            Me.RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    ''' <summary>
    ''' Backs IsSelectButtonVisisble; Initialize sets this field to False directly, so no change
    ''' notice is raised at that point.
    ''' </summary>
    Private m_IsSelectButtonVisisble As Boolean
    Public Property IsSelectButtonVisisble As Boolean
        Get
            Return Me.m_IsSelectButtonVisisble
        End Get
        Set(value As Boolean)
            Me.m_IsSelectButtonVisisble = value
            Me.RaisePropertyChanged("IsSelectButtonVisisble")
        End Set
    End Property

#Region "Commands"
    ''' <summary>
    ''' Each read creates a new RelayCommand, and every one of them is routed to OnSave.
    ''' </summary>
    Public ReadOnly Property SaveCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    ''' <summary>
    ''' Closes the popup without writing anything.
    ''' </summary>
    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

#End Region

#Region "ViewModel Constructors"
    ''' <summary>
    ''' All loading happens here, so the list of candidate issues is fixed for the life of the
    ''' popup.
    ''' </summary>
    Public Sub New(CustomerServiceIssue As CreateCustomerServiceIssue)
        Initialize(CustomerServiceIssue)

    End Sub

#End Region

#Region "ViewModel Methods"

    ''' <summary>
    ''' Inialize basic entities or field values.
    ''' </summary>
    ''' <param name="CustomerServiceIssue"></param>
    ''' <remarks></remarks>
    Private Sub Initialize(CustomerServiceIssue As CreateCustomerServiceIssue)
        ' Kept for the lookup lists used to build display text and for the refresh call after a
        ' first association.
        m_CustomerServiceIssueVM = CustomerServiceIssue
        m_IsSelectButtonVisisble = False
        'Get the active item.
        m_CustomerServiceIssueModel = CustomerServiceIssue.CustomerServiceIssueModel

        ' Remember the existing link, if any, so that OnSave can compare it with the new choice.
        If m_CustomerServiceIssueModel.CustomerServieIssueRelatedID.HasValue Then
            m_OriginalAssociatedID = m_CustomerServiceIssueModel.CustomerServieIssueRelatedID.Value
        End If


        'Get the Reported By and Reported About values
        'Reported By
        If Not m_CustomerServiceIssueModel.CustomerServiceIssueComplainer Is Nothing Then
            'Family
            With m_CustomerServiceIssueModel.CustomerServiceIssueComplainer
                ' The checks run in a fixed priority order: family, vendor, staff user, then other
                ' text. The first value present wins and the other fields are cleared. For
                ' example, a complainer with FamilyID 5 and VendorID 9 yields a family filter of 5
                ' only. If none of them is present, all the fields keep their defaults of Nothing
                ' and False.
                If .FamilyID.HasValue Then
                    m_ReportedByFamilyID = .FamilyID.Value
                    m_ReportedByVendorID = Nothing
                    m_ReportedByWICStaffID = Nothing
                    m_ReportedByOther = Nothing
                    m_ReportedByAnonymouse = False
                ElseIf .VendorID.HasValue Then
                    m_ReportedByFamilyID = Nothing
                    m_ReportedByVendorID = .VendorID.Value
                    m_ReportedByWICStaffID = Nothing
                    m_ReportedByOther = Nothing
                    m_ReportedByAnonymouse = False
                ElseIf .AppUserID.HasValue Then
                    m_ReportedByFamilyID = Nothing
                    m_ReportedByVendorID = Nothing
                    m_ReportedByWICStaffID = .AppUserID.Value
                    m_ReportedByOther = Nothing
                    m_ReportedByAnonymouse = False
                ElseIf Not String.IsNullOrEmpty(.Other) Then
                    m_ReportedByFamilyID = Nothing
                    m_ReportedByVendorID = Nothing
                    m_ReportedByWICStaffID = Nothing
                    m_ReportedByOther = .Other
                    m_ReportedByAnonymouse = False
                End If
            End With
        Else
            'Anonouymos
            m_ReportedByFamilyID = Nothing
            m_ReportedByVendorID = Nothing
            m_ReportedByWICStaffID = Nothing
            m_ReportedByOther = Nothing
            ' No complainer record means an anonymous report; only the flag carries information
            ' here.
            m_ReportedByAnonymouse = True
        End If

        'Reported About
        If Not m_CustomerServiceIssueModel.CustomerServiceIssueComplainee Is Nothing Then
            'Family
            With m_CustomerServiceIssueModel.CustomerServiceIssueComplainee
                ' Uses the same winner-takes-all order as the reporter, extended with policy text,
                ' state, local agency and clinic in that order. With no complainee record, every
                ' reported-about field stays Nothing.
                If .FamilyID.HasValue Then
                    m_ReportedAboutFamilyID = .FamilyID.Value
                    m_ReportedAboutVendorID = Nothing
                    m_ReportedAboutWICStaffID = Nothing
                    m_ReportedAboutOther = Nothing
                    m_ReportedAboutPolicyAndProcedure = Nothing
                    m_ReportedAboutStateID = Nothing
                    m_ReportedAboutLocalAgencyID = Nothing
                    m_ReportedAboutClinicID = Nothing
                ElseIf .VendorID.HasValue Then
                    m_ReportedAboutFamilyID = Nothing
                    m_ReportedAboutVendorID = .VendorID.Value
                    m_ReportedAboutWICStaffID = Nothing
                    m_ReportedAboutOther = Nothing
                    m_ReportedAboutPolicyAndProcedure = Nothing
                    m_ReportedAboutStateID = Nothing
                    m_ReportedAboutLocalAgencyID = Nothing
                    m_ReportedAboutClinicID = Nothing
                ElseIf .AppUserID.HasValue Then
                    m_ReportedAboutFamilyID = Nothing
                    m_ReportedAboutVendorID = Nothing
                    m_ReportedAboutWICStaffID = .AppUserID.Value
                    m_ReportedAboutOther = Nothing
                    m_ReportedAboutPolicyAndProcedure = Nothing
                    m_ReportedAboutStateID = Nothing
                    m_ReportedAboutLocalAgencyID = Nothing
                    m_ReportedAboutClinicID = Nothing
                ElseIf Not String.IsNullOrEmpty(.Other) Then
                    m_ReportedAboutFamilyID = Nothing
                    m_ReportedAboutVendorID = Nothing
                    m_ReportedAboutWICStaffID = Nothing
                    m_ReportedAboutOther = .Other
                    m_ReportedAboutPolicyAndProcedure = Nothing
                    m_ReportedAboutStateID = Nothing
                    m_ReportedAboutLocalAgencyID = Nothing
                    m_ReportedAboutClinicID = Nothing
                ElseIf Not String.IsNullOrEmpty(.PolicyAndProcedure) Then
                    m_ReportedAboutFamilyID = Nothing
                    m_ReportedAboutVendorID = Nothing
                    m_ReportedAboutWICStaffID = Nothing
                    m_ReportedAboutOther = Nothing
                    m_ReportedAboutPolicyAndProcedure = .PolicyAndProcedure
                    m_ReportedAboutStateID = Nothing
                    m_ReportedAboutLocalAgencyID = Nothing
                    m_ReportedAboutClinicID = Nothing
                ElseIf .StateID.HasValue Then
                    m_ReportedAboutFamilyID = Nothing
                    m_ReportedAboutVendorID = Nothing
                    m_ReportedAboutWICStaffID = Nothing
                    m_ReportedAboutOther = Nothing
                    m_ReportedAboutPolicyAndProcedure = Nothing
                    m_ReportedAboutStateID = .StateID.Value
                    m_ReportedAboutLocalAgencyID = Nothing
                    m_ReportedAboutClinicID = Nothing
                ElseIf .LocalAgemcyID.HasValue Then
                    m_ReportedAboutFamilyID = Nothing
                    m_ReportedAboutVendorID = Nothing
                    m_ReportedAboutWICStaffID = Nothing
                    m_ReportedAboutOther = Nothing
                    m_ReportedAboutPolicyAndProcedure = Nothing
                    m_ReportedAboutStateID = Nothing
                    m_ReportedAboutLocalAgencyID = .LocalAgemcyID.Value
                    m_ReportedAboutClinicID = Nothing
                ElseIf .ClinicID.HasValue Then
                    m_ReportedAboutFamilyID = Nothing
                    m_ReportedAboutVendorID = Nothing
                    m_ReportedAboutWICStaffID = Nothing
                    m_ReportedAboutOther = Nothing
                    m_ReportedAboutPolicyAndProcedure = Nothing
                    m_ReportedAboutStateID = Nothing
                    m_ReportedAboutLocalAgencyID = Nothing
                    m_ReportedAboutClinicID = .ClinicID.Value
                End If
            End With
        End If
        ' The model query receives every filter value, including the ones left as Nothing; the
        ' matching rule it applies lives in the model layer.
        Dim listToAssociate = Tormevo.Model.CustomerServiceIssue.GetCustomerServiceIssueToBeAssociated(m_ReportedByFamilyID, m_ReportedByVendorID, m_ReportedByWICStaffID, m_ReportedByOther, m_ReportedByAnonymouse, m_ReportedAboutFamilyID, m_ReportedAboutVendorID, m_ReportedAboutWICStaffID, m_ReportedAboutOther, m_ReportedAboutPolicyAndProcedure, m_ReportedAboutStateID, m_ReportedAboutLocalAgencyID, m_ReportedAboutClinicID)
        ' When the query finds nothing, m_RelatedCustomerIssues stays Nothing and IsIssueAvailable
        ' stays False.
        If listToAssociate.Count > 0 Then
            ' Assigned to the backing field rather than the property, so no RelatedCustomerIssues
            ' change notice is raised here.
            m_RelatedCustomerIssues = New Collections.ObjectModel.ObservableCollection(Of CustomerServiceIssueVMToBeRelated)
            For Each csItem In listToAssociate
                ' Skip the issue being edited so it can never be offered as its own related issue.
                If Not csItem.ID = m_CustomerServiceIssueModel.ID Then
                    Dim customerServiceIssueVM As New CustomerServiceIssueVMToBeRelated
                    ' Subscribing lets a row's selection clear the popup's "IsSelected" error
                    ' immediately, before the next save.
                    AddHandler customerServiceIssueVM.ClearValidation, AddressOf OnRaiseValidationError
                    'Transfer or Copy the lookups for the CS Issue categories
                    With customerServiceIssueVM
                        .ID = csItem.ID
                        ' The date is shown in the current culture's short date form.
                        .CreationDate = csItem.IssueCreatedDate.ToShortDateString()
                        ' The status name is resolved by matching the issue's status ID against
                        ' the configured status list.
                        .Status = (From _Status In ConfigurationVM.CustomerServiceIssueStatuses
                                   Where _Status.ID = csItem.ctCustomerServiceIssueStatusID).SingleOrDefault.Name
                    End With
                    ' Pre-select the row that is currently linked, so the popup opens showing the
                    ' existing association. For example, a related ID of 42 marks the row with ID
                    ' 42 as selected.
                    If m_CustomerServiceIssueModel.CustomerServieIssueRelatedID.HasValue Then
                        If customerServiceIssueVM.ID = m_CustomerServiceIssueModel.CustomerServieIssueRelatedID.Value Then
                            customerServiceIssueVM.IsSelected = True
                        End If
                    End If

                    'Get the Reported By and Reported About values
                    'Reported By
                    If csItem.CustomerServiceIssuePartyComplainerID.HasValue Then
                        'Family
                        Dim reportedBy = csItem.CustomerServiceIssueComplainer
                        ' Builds the reporter text in the same priority order as the filter. If
                        ' the complainer record exists but none of the branches applies,
                        ' IssueReportedBy stays Nothing.
                        If Not reportedBy Is Nothing Then
                            If reportedBy.FamilyID.HasValue Then
                                ' A family is shown by its WicId and its first parent or
                                ' guardian's full name; no text is set when that parent or
                                ' guardian is missing.
                                Dim reportedByFamily = Family.GetFamily(reportedBy.FamilyID.Value)
                                If Not reportedByFamily Is Nothing Then
                                    If Not reportedByFamily.ParentGuardian1 Is Nothing Then
                                        customerServiceIssueVM.IssueReportedBy = String.Format("Family ID: {0};  {1}", reportedByFamily.WicId, reportedByFamily.ParentGuardian1.FullName)
                                    End If
                                End If
                            ElseIf reportedBy.VendorID.HasValue Then
                                Dim reportedByVendor = Model.Vendor.GetVendor(reportedBy.VendorID.Value)
                                If Not reportedByVendor Is Nothing Then
                                    ' Authorized vendors are identified by WicId; a vendor with
                                    ' any other authorization status is identified by
                                    ' ApplicationId.
                                    If reportedByVendor.CurrentVendorAuthorization.VendorAuthorizationStatusID = Tormevo.Utility.Enums.VendorAuthorizationStatusType.Authorized Then
                                        customerServiceIssueVM.IssueReportedBy = String.Format("Vendor ID: {0};  {1}", reportedByVendor.WicId, reportedByVendor.Name)
                                    Else
                                        customerServiceIssueVM.IssueReportedBy = String.Format("Vendor ID: {0};  {1}", reportedByVendor.ApplicationId, reportedByVendor.Name)
                                    End If
                                End If
                            ElseIf reportedBy.AppUserID.HasValue Then
                                ' A staff user is shown by user name and person name.
                                Dim user = New AppUserVM(AppUser.GetUser(reportedBy.AppUserID.Value))
                                If Not user Is Nothing Then
                                    customerServiceIssueVM.IssueReportedBy = String.Format("WIC Staff User ID: {0};  {1}", user.UserName, user.PersonName)
                                End If
                            ElseIf Not String.IsNullOrEmpty(reportedBy.Other) Then
                                customerServiceIssueVM.IssueReportedBy = String.Format("Other: {0}", reportedBy.Other)
                            End If
                        End If
                    Else
                        ' A null complainer ID on the candidate issue is shown as an anonymous
                        ' report.
                        customerServiceIssueVM.IssueReportedBy = "Anonymous"
                    End If

                    'Reported About
                    If csItem.CustomerServiceIssuePartyComplainteeID.HasValue Then
                        ' The complainee text follows the same order as the filter. State, local
                        ' agency and clinic names come from the parent's lookup lists rather than
                        ' from model queries, and the text stays Nothing when an ID is not found
                        ' in its list.
                        Dim complainee = csItem.CustomerServiceIssueComplainee
                        If Not complainee Is Nothing Then
                            'Family
                            If complainee.FamilyID.HasValue Then
                                Dim complaineeFamily = Family.GetFamily(complainee.FamilyID.Value)
                                If Not complaineeFamily Is Nothing Then
                                    If Not complaineeFamily.ParentGuardian1 Is Nothing Then
                                        customerServiceIssueVM.IssueReportedAbout = String.Format("Family ID: {0};  {1}", complaineeFamily.WicId, complaineeFamily.ParentGuardian1.FullName)
                                    End If
                                End If
                            ElseIf complainee.VendorID.HasValue Then
                                Dim complaineeVendor = Model.Vendor.GetVendor(complainee.VendorID.Value)
                                If Not complaineeVendor Is Nothing Then
                                    If complaineeVendor.CurrentVendorAuthorization.VendorAuthorizationStatusID = Tormevo.Utility.Enums.VendorAuthorizationStatusType.Authorized Then
                                        customerServiceIssueVM.IssueReportedAbout = String.Format("Vendor ID: {0};  {1}", complaineeVendor.WicId, complaineeVendor.Name)
                                    Else
                                        customerServiceIssueVM.IssueReportedAbout = String.Format("Vendor ID: {0};  {1}", complaineeVendor.ApplicationId, complaineeVendor.Name)
                                    End If
                                End If
                            ElseIf complainee.AppUserID.HasValue Then
                                Dim user = New AppUserVM(AppUser.GetUser(complainee.AppUserID.Value))
                                If Not user Is Nothing Then
                                    customerServiceIssueVM.IssueReportedAbout = String.Format("WIC Staff User ID: {0};  {1}", user.UserName, user.PersonName)
                                End If
                            ElseIf Not String.IsNullOrEmpty(complainee.Other) Then
                                customerServiceIssueVM.IssueReportedAbout = String.Format("Other: {0}", complainee.Other)
                            ElseIf Not String.IsNullOrEmpty(complainee.PolicyAndProcedure) Then
                                customerServiceIssueVM.IssueReportedAbout = String.Format("Policy & Procedure: {0}", complainee.PolicyAndProcedure)
                            ElseIf complainee.StateID.HasValue Then
                                ' SingleOrDefault returns Nothing when no agency has the ID, which
                                ' the next check handles.
                                Dim stateAgency = (From _Item In m_CustomerServiceIssueVM.StateAgencies
                                                       Where _Item.ID = complainee.StateID.Value).Select(Function(_Item) _Item).SingleOrDefault
                                If Not stateAgency Is Nothing Then
                                    customerServiceIssueVM.IssueReportedAbout = String.Format("State Agency: {0}", stateAgency.StateAgencyName)
                                End If
                            ElseIf complainee.LocalAgemcyID.HasValue Then
                                Dim localAgency = (From _Item In m_CustomerServiceIssueVM.LocalAgencies
                                                       Where _Item.ID = complainee.LocalAgemcyID.Value).Select(Function(_Item) _Item).SingleOrDefault
                                If Not localAgency Is Nothing Then
                                    customerServiceIssueVM.IssueReportedAbout = String.Format("Local Agency: {0}", localAgency.LocalAgencyName)
                                End If
                            ElseIf complainee.ClinicID.HasValue Then
                                Dim clinicName = (From _Item In m_CustomerServiceIssueVM.Clinics
                                                      Where _Item.ID = complainee.ClinicID.Value).Select(Function(_Item) _Item).SingleOrDefault
                                If Not clinicName Is Nothing Then
                                    customerServiceIssueVM.IssueReportedAbout = String.Format("Clinic: {0}", clinicName.ClinicName)
                                End If
                            End If
                        End If
                    End If
                    ' A row is added only for issues other than the one being edited.
                    m_RelatedCustomerIssues.Add(customerServiceIssueVM)
                End If

                ' Availability is recomputed after each search result, so once the loop ends it
                ' reflects whether any row was added. For example, if the only match is the
                ' current issue, it ends as False.
                If m_RelatedCustomerIssues.Count > 0 Then
                    m_IsIssueAvailable = True
                Else
                    m_IsIssueAvailable = False
                End If
                Me.RaisePropertyChanged("IsIssueAvailable")
            Next
        End If
    End Sub

    ''' <summary>
    ''' Upates the associations.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Private Sub OnSave(value As Object)
        ' Old errors are cleared first so that an earlier missing-selection error does not linger
        ' once a row has been chosen.
        Me.ClearAllValidationErrors()
        ' Validate also stores the chosen row in m_SelectedIssue, which every branch below reads.
        Me.Validate()

        If Me.IsValid Then
            Try
                'Creating Transaction Scope object  
                Using scope = New TransactionScope()
                    'Transaction Scope block code

                    If m_OriginalAssociatedID.HasValue AndAlso Not m_SelectedIssue Is Nothing Then
                        ' Choosing the same issue as before writes nothing. Return leaves the
                        ' Using block without Complete, which is harmless because no change was
                        ' made.
                        If m_OriginalAssociatedID.Value = m_SelectedIssue.ID Then
                            Me.ShowPopup = False
                            PostStatusMessage(StringTable.CustomerServiceIssue.InformationalMessages.IssueAssociatedNoChange)
                            Return
                        End If
                        'Reassociate with a different Issue
                        m_CustomerServiceIssueModel.CustomerServieIssueRelatedID = m_SelectedIssue.ID
                        ' Persists the issue with its new related ID, replacing the previous link.
                        Tormevo.Model.CustomerServiceIssue.InsertOrUpdateCustomerServiceIssue(m_CustomerServiceIssueModel)
                        Me.ShowPopup = False
                        PostStatusMessage(StringTable.CustomerServiceIssue.InformationalMessages.IssueReassociated)
                    Else
                        'Insert the new associtation
                        m_CustomerServiceIssueModel.CustomerServieIssueRelatedID = m_SelectedIssue.ID
                        ' Reached when the issue had no earlier link. Only this path asks the
                        ' parent to refresh its associate button, since the issue has just gained
                        ' its first association.
                        Tormevo.Model.CustomerServiceIssue.InsertOrUpdateCustomerServiceIssue(m_CustomerServiceIssueModel)
                        Me.ShowPopup = False
                        m_CustomerServiceIssueVM.RefreshAssociateButtonContent()
                        PostStatusMessage(StringTable.CustomerServiceIssue.InformationalMessages.IssueAssociated)
                    End If
                    ' Completing the scope commits the update; if the block is left without this
                    ' call, disposal rolls the work back.
                    scope.Complete()
                End Using
            Catch ex As Exception
                ' Rethrows the original exception unchanged, so the caller sees the failure and
                ' the scope is disposed without committing.
                Throw
            End Try
        Else

            ' Raise Property changed events so that validation error icons are shown, even when
            ' there is no property changed event being raised on a page's property.
            Me.IsValidationErrorSummaryVisible = True
            Me.RaisePropertyChanged()
        End If
    End Sub

    ''' <summary>
    ''' Cancel the associaion depicting able popup window.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Private Sub OnCancel(value As Object)
        ' Closing without saving leaves the model and its related ID untouched.
        Me.ShowPopup = False
    End Sub

    Private Sub Validate()
        ' SingleOrDefault yields Nothing when no row is selected and throws
        ' InvalidOperationException when more than one row is selected.
        m_SelectedIssue = (From _Issue In m_RelatedCustomerIssues
                          Where (_Issue.IsSelected = True)
                          Select _Issue).SingleOrDefault()
        If m_SelectedIssue Is Nothing Then
            ' The error is keyed "IsSelected", the same key that OnRaiseValidationError clears
            ' when any row's selection changes.
            AddValidationError("IsSelected", StringTable.CustomerServiceIssue.ValidationErrorMessages.IsSelected, MessageType.Erratum)
        End If
    End Sub

    ''' <summary>
    ''' Handles the ClearValidation event raised from the ViewModels representing the list of related issues.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnRaiseValidationError()
        ' Runs on every row's IsSelected set, whether to True or to False.
        ClearValidationErrors("IsSelected")
    End Sub
#End Region

    ''' <summary>
    ''' The setter raises a change notice, but Initialize fills the backing field directly instead
    ''' of going through it.
    ''' </summary>
    Public Property RelatedCustomerIssues As System.Collections.ObjectModel.ObservableCollection(Of CustomerServiceIssueVMToBeRelated)
        Get
            Return m_RelatedCustomerIssues
        End Get
        Set(value As System.Collections.ObjectModel.ObservableCollection(Of CustomerServiceIssueVMToBeRelated))
            m_RelatedCustomerIssues = value
            Me.RaisePropertyChanged("RelatedCustomerIssues")
        End Set
    End Property

    ''' <summary>
    ''' Nothing until Initialize finds at least one search result.
    ''' </summary>
    Private m_RelatedCustomerIssues As System.Collections.ObjectModel.ObservableCollection(Of CustomerServiceIssueVMToBeRelated)
    ''' <summary>
    ''' Written by Validate on each save attempt and read by OnSave to get the ID to link.
    ''' </summary>
    Private m_SelectedIssue As CustomerServiceIssueVMToBeRelated

End Class

''' <summary>
''' One row in the popup list, holding display-ready text for a candidate issue plus the user's
''' selection.
''' </summary>
Public Class CustomerServiceIssueVMToBeRelated
    Inherits ViewModelBase

    Private m_IsSelected As Boolean

    Public Property IsSelected As Boolean
        Get
            Return m_IsSelected
        End Get
        Set(value As Boolean)
            ' The setter raises ClearValidation on every set but raises no property change notice.
            m_IsSelected = value
            RaiseEvent ClearValidation()
        End Set
    End Property

    ''' <summary>
    ''' Handled by the popup's OnRaiseValidationError, which is attached when the row is created.
    ''' </summary>
    Public Event ClearValidation()

    ''' <summary>
    ''' Customer service issue ID - from data model
    ''' </summary>
    Public Property ID As Integer

    ''' <summary>
    ''' Already formatted by the popup as a short date string.
    ''' </summary>
    Public Property CreationDate As String

    Public Property Status As String

    ''' <summary>
    ''' Stays Nothing when no display text could be built for the reporter.
    ''' </summary>
    Public Property IssueReportedBy As String

    ''' <summary>
    ''' Stays Nothing when the complainee is missing or its lookup finds no match.
    ''' </summary>
    Public Property IssueReportedAbout As String

End Class
