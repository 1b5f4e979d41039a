' Loads the current clinic's temporary certifications on a background task, wraps each in a
' CertificationVM ordered by end date, and overlays any bloodwork-due details onto the matching
' entries. It then selects the first entry. Selecting an entry copies that certification's
' individual and family into fields, which Family, Indivual and Telephone read. CertificationVM
' works out its missing-document text and day count from the temporary end date and an
' income-proof check.
Imports Tormevo.Framework
Imports Tormevo.Framework.Formatting
Imports Tormevo.Model
Imports Tormevo.ProxyService
Imports Microsoft.Practices.Composite.Events
Imports Tormevo.Clinic.Common
Imports Tormevo.Clinic.ViewModel.Events

Public Class DocumentsAssessment
    Inherits ViewModelBase

    Private m_SelectedCertificationVM As CertificationVM
    Private m_IsCertificationSelected As Boolean
    Private m_Family As Family
    Private m_Individual As Individual
    Private m_TemporaryCertifications As List(Of Certification)
    Private m_TemporaryCertificationsVM As New List(Of CertificationVM)

#Region " Properties "


    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            ' Each read builds a new RelayCommand around OnCancel rather than caching one
            ' instance.
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property


    ''' <summary>
    ''' Get/set the list of temporary Certifications that are going to expire soon.
    ''' </summary>
    Public Property TemporaryCertificationsVM() As List(Of CertificationVM)
        Get
            Return m_TemporaryCertificationsVM
        End Get
        Set(ByVal Value As List(Of CertificationVM))
            m_TemporaryCertificationsVM = Value
            RaisePropertyChanged("TemporaryCertificationsVM")
        End Set
    End Property

    Public Property SelectedCertificationVM() As CertificationVM
        Get
            Return m_SelectedCertificationVM
        End Get
        Set(ByVal Value As CertificationVM)
            m_SelectedCertificationVM = Value
            If m_SelectedCertificationVM IsNot Nothing Then
                ' Assumes the selected certification has a non-null Individual and Family; the
                ' next line dereferences both.
                m_Individual = m_SelectedCertificationVM.CurrentCert.Individual
                m_Family = m_SelectedCertificationVM.CurrentCert.Individual.Family

                ' Telephone is computed from m_Family, so it is raised together with the selection
                ' so that bound views refresh it.
                RaisePropertyChanged("SelectedCertificationVM", "Telephone")
            End If
        End Set
    End Property

    Public ReadOnly Property IsCertificationSelected As Boolean
        Get
            Return m_SelectedCertificationVM IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property Family As Family
        Get
            Return m_Family
        End Get
    End Property

    Public ReadOnly Property Indivual As Individual
        Get
            Return m_Individual
        End Get
    End Property

    Public ReadOnly Property Telephone As String
        Get
            Dim _PhoneNumber As String = String.Empty

            If m_SelectedCertificationVM IsNot Nothing Then
                ' Selection order: the primary number among phones not flagged IsDoNotCall, else
                ' the first such phone, else an empty string. For example, with phones A
                ' (do-not-call, primary), B (callable) and C (callable, primary), C is shown.
                If m_Family IsNot Nothing AndAlso m_Family.Telephones.Any Then

                    Dim _DoNotCallNumbers As List(Of Phone) =
                        (From x In m_Family.Telephones
                         Where Not x.IsDoNotCall).ToList

                    If _DoNotCallNumbers.Any Then

                        Dim _Phone As Phone =
                            (From x In _DoNotCallNumbers
                             Where x.IsPrimary = True).FirstOrDefault

                        If (_Phone IsNot Nothing) Then
                            _PhoneNumber = FormatPhoneNumberWithTypeName(_Phone)
                        Else
                            _PhoneNumber = FormatPhoneNumberWithTypeName(_DoNotCallNumbers.First)
                        End If
                    End If

                End If
            End If

            Return _PhoneNumber
        End Get
    End Property
#End Region

    Public Sub New()

        Me.Initialize()

    End Sub

    Private Sub Initialize()

        IsPageLoading = True
        ' The loading flag is set before the task starts, and GetCurrentClinicCertifications
        ' clears it when it finishes; the Nothing here becomes its unused parameter.
        StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)(AddressOf GetCurrentClinicCertifications, Nothing))
    End Sub

    Private Sub OnCancel(ByVal NavigateTo As Object)
        ' The NavigateTo argument is ignored; cancelling always publishes a back-navigation event
        ' with no payload.
        EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub


    Private Function FormatPhoneNumberWithTypeName(ByVal _Phone As Phone) As String
        ' Produces the formatted number followed by the phone type name in parentheses; requires
        ' _Phone.Type to be non-null.
        Return String.Format("{0} ({1})", US.FormatPhoneNumber(_Phone.Number), _Phone.Type.Name)
    End Function

    ''' <summary>
    ''' Pull the clinic's temporary certifications and build a 
    ''' collection of CertificationVM objects.
    ''' </summary>
    Private Sub GetCurrentClinicCertifications(ByVal Paramater As Object)

        Dim _BloodworkDueDetail As New List(Of BloodworkDueDetail)
        Dim _CertificationVM As New List(Of CertificationVM)
        ' The empty bloodwork list is handed to the service call and read afterward, so any
        ' details for the clinic are expected to come back in it.
        Dim _TemporaryCertifications As List(Of Certification) = DataServicesFactory.GetCertificationDataService.GetTemporaryCertificationsByClinicID(Tormevo.Model.Clinic.Current.ID, _BloodworkDueDetail)

        ' An empty result skips all view-model building, but IsPageLoading is still cleared below.
        If _TemporaryCertifications.Any AndAlso
           _TemporaryCertifications.First IsNot Nothing Then
            ' Sorting ascending by EndDate makes the earliest-ending certification the first entry
            ' and so the default selection.
            m_TemporaryCertifications = (From x In _TemporaryCertifications Order By x.EndDate Select x).ToList

            _CertificationVM.AddRange(From _Cert In m_TemporaryCertifications
                                      Select New CertificationVM(_Cert))

            ' Bloodwork details whose CertificationID matches no entry are skipped; if several
            ' match one entry, the last one processed sets its text and dates.
            For Each itemDetail In _BloodworkDueDetail

                Dim Vm As CertificationVM = (From x In _CertificationVM
                                             Where x.CurrentCert.ID = itemDetail.CertificationID).FirstOrDefault()
                If Vm IsNot Nothing Then
                    ' The constructor's missing-document and income text is discarded, so a
                    ' bloodwork entry shows only the bloodwork message and its due date replaces
                    ' the temporary end date.
                    Vm.MissingDocuments = String.Empty
                    Vm.MissingDocuments += StringTable.DocumentAssessment.InformationalMessages.BloodworkDue
                    Vm.DueDate = itemDetail.DueDate
                    ' NoOfDays follows the bloodwork due date, negative once it has passed.
                    ' DateDiff counts day boundaries, e.g. today the 10th and due the 15th
                    ' gives 5.
                    Vm.NoOfDays = CInt(DateDiff(DateInterval.Day, TormevoDate.Today.Date, Vm.DueDate))
                End If
            Next


            If _CertificationVM.Any Then
                Me.TemporaryCertificationsVM = _CertificationVM
                ' Assigning through the property, rather than the field, fills m_Individual and
                ' m_Family and raises change notifications.
                Me.SelectedCertificationVM = _CertificationVM.First
            End If

        End If

        Me.IsPageLoading = False

    End Sub

End Class

Public Class CertificationVM

    Property FamilyName As String
    Property IndividualName As String
    Property StartDate As Date
    Property EndDate As Date
    Property MissingDocuments As String
    Property DueDate As Date
    Property NoOfDays As Integer?
    Property CurrentCert As Certification


    ''' <summary>
    ''' Requires the certification's Individual, Family and ParentGuardian1 to be non-null; the
    ''' names are stored upper-cased.
    ''' </summary>
    Sub New(ByVal _Cert As Certification)

        Me.CurrentCert = _Cert
        Me.FamilyName = _Cert.Individual.Family.ParentGuardian1.FullName.ToUpper
        Me.IndividualName = _Cert.Individual.FullName.ToUpper
        Me.StartDate = _Cert.StartDate
        Me.EndDate = _Cert.EndDate
        ' Without a temporary end date, MissingDocuments stays Nothing, DueDate keeps its default,
        ' and NoOfDays stays Nothing.
        If (_Cert.TemporaryEndDate.HasValue) Then
            Me.MissingDocuments = _Cert.MissingDocuments
            Me.MissingDocuments += Me.CheckIncomeProofRequired(_Cert.IncomeContact)
            Me.DueDate = _Cert.TemporaryEndDate.Value
            ' For example, today the 10th and a temporary end date of the 8th gives -2.
            Me.NoOfDays = CInt(DateDiff(DateInterval.Day, TormevoDate.Today.Date, Me.DueDate))
        End If
    End Sub

    ''' <summary>
    ''' Returns either an empty string or the income-due message followed by CRLF, so it can be
    ''' appended directly after the missing-documents text.
    ''' </summary>
    Private Function CheckIncomeProofRequired(_IncomeContact As IncomeContact) As String
        Dim IsProofAccepted, IsValid As Boolean
        If _IncomeContact IsNot Nothing Then
            If _IncomeContact.IsFamilyEligible Then
                ' A family-eligible contact passes when it is adjunct eligible, or has a verified
                ' adjunct detail for this certification's individual.
                If _IncomeContact.IsAdjunctEligible.GetValueOrDefault() OrElse (_IncomeContact.AdjunctDetails.Count > 0 AndAlso _IncomeContact.AdjunctDetails.Any(Function(_AD As AdjunctDetail) _AD.IndividualID = Me.CurrentCert.IndividualID AndAlso _AD.IsVerified)) Then
                    IsValid = True
                    Return ""
                End If
                If _IncomeContact.IsIncomeEligible.GetValueOrDefault() Then
                    If _IncomeContact.FamilyIncomeProofVerified Then
                        IsValid = True
                        Return ""
                    End If
                    ' A zero-income reason above zero counts as accepted proof, so control falls
                    ' through to the final check and returns String.Empty.
                    If (_IncomeContact.lkZeroIncomeReasonID.HasValue AndAlso _IncomeContact.lkZeroIncomeReasonID.Value > 0) Then
                        IsProofAccepted = True
                    Else
                        IsValid = False
                        Return StringTable.DocumentAssessment.InformationalMessages.IncomeDue & vbCrLf
                    End If
                End If
            Else
                ' A contact that is not family eligible and has no adjunct details leaves both
                ' flags False and reaches the income-due message at the end.
                If _IncomeContact.AdjunctDetails.Count > 0 Then
                    If _IncomeContact.AdjunctDetails.Any(Function(_AD As AdjunctDetail) _AD.IndividualID = Me.CurrentCert.IndividualID AndAlso _AD.IsVerified) Then

                        IsValid = True
                        Return ""
                    Else
                        IsValid = False
                        Return StringTable.DocumentAssessment.InformationalMessages.IncomeDue & vbCrLf

                    End If
                End If
            End If
        End If
        ' Reached when there is no contact, when a family-eligible contact is neither adjunct nor
        ' income eligible, or when a zero-income reason was accepted; only that last case returns
        ' empty.
        If (Not IsProofAccepted) AndAlso (Not IsValid) Then
            Return StringTable.DocumentAssessment.InformationalMessages.IncomeDue & vbCrLf
        End If
        Return String.Empty
    End Function

End Class
