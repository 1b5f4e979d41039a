' Two view models that turn model records into text and flags for display. MotherInformationVM
' reads a Pregnancy once in its constructor and stores the participant name, IDs, one date chosen
' by a header text, and Yes/No answers for labor medication and breast pump issuance. Its setters
' raise no change notifications, so values are expected to be fixed at construction.
' ContactSummary holds a collection of ContactDetail rows plus flags that raise PropertyChanged.
' Its two Add methods append rows built from nutrition education contacts or from a child's
' immunization contact.
Imports System.Collections.ObjectModel

Public Class MotherInformationVM
    Inherits ViewModelBase

    'Properties
    Public Overridable Property ParticipantName As String
        Get
            Return m_ParticipantName
        End Get
        Set(ByVal Value As String)
            m_ParticipantName = Value
        End Set
    End Property

    Public Overridable Property ParticipantID As String
        Get
            Return m_ParticipantID
        End Get
        Set(ByVal Value As String)
            m_ParticipantID = Value
        End Set
    End Property

    Public Overridable Property PregnancyID As Integer
        Get
            Return m_PregnancyID
        End Get
        Set(ByVal Value As Integer)
            m_PregnancyID = Value
        End Set
    End Property

    Public Overridable Property ExpectedDeliveryDate As String
        Get
            Return m_ExpectedDeliveryDate
        End Get
        Set(ByVal Value As String)
            m_ExpectedDeliveryDate = Value
        End Set
    End Property

    Public Property MedicationUsedInLabor As String
        Get
            Return m_MedicationUsedInLabor
        End Get
        Set(ByVal Value As String)
            m_MedicationUsedInLabor = Value
        End Set
    End Property


    Public Property IsBreastPumpPorvided As String
        Get
            Return m_IsBreastPumpPorvided
        End Get
        Set(ByVal Value As String)
            m_IsBreastPumpPorvided = Value
        End Set
    End Property
    'private variables
    Private m_ParticipantName As String
    Private m_ExpectedDeliveryDate As String
    Private m_ParticipantID As String
    Private m_IsBreastPumpPorvided As String
    Private m_MedicationUsedInLabor As String
    Private m_PregnancyID As Integer

    Dim m_BreastPumpIssuance As Model.BreastPumpIssuanceContact = New Model.BreastPumpIssuanceContact


    ''' <summary>
    ''' Builds every display value from the pregnancy in one pass. A Nothing pregnancy leaves all
    ''' strings Nothing and PregnancyID 0, not "(No Data)" or "No". EDDHeader chooses which date is
    ''' shown and must equal one of the two header texts tested below; any other text gives "(No
    ''' Data)".
    ''' </summary>
    Public Sub New(ByVal Pregnancy As Model.Pregnancy, EDDHeader As String)
        If Pregnancy IsNot Nothing Then
            m_ParticipantName = Pregnancy.Woman.FirstName & " " & Pregnancy.Woman.LastName
            m_PregnancyID = Pregnancy.ID
            m_ParticipantID = Pregnancy.Woman.ParticipantID
            ' The header picks the source before any fallback happens. For example, "Delivery
            ' Date" with no DeliveryDate gives "(No Data)" even when LatestEDD has a value; no
            ' other date is tried.
            If EDDHeader = "Delivery Date" AndAlso Pregnancy.DeliveryDate.HasValue Then
                m_ExpectedDeliveryDate = Pregnancy.DeliveryDate.Value.ToShortDateString
            ElseIf EDDHeader = "Expected Date of Delivery" AndAlso Pregnancy.LatestEDD.HasValue Then
                m_ExpectedDeliveryDate = Pregnancy.LatestEDD.Value.ToShortDateString
            Else
                m_ExpectedDeliveryDate = "(No Data)"
            End If

            ' "Yes" when at least one labor medication record exists; an empty collection gives
            ' "No".
            If Pregnancy.PregnancyLaborMedications.Count > 0 Then
                m_MedicationUsedInLabor = "Yes"
            Else
                m_MedicationUsedInLabor = "No"
            End If

            ' The lookup uses the woman's ID, not the pregnancy ID, so the flag reflects every
            ' issuance contact the lookup returns for her.
            Dim issuanceContacts As IList(Of Tormevo.Model.BreastPumpIssuanceContact) = Tormevo.Model.BreastPumpIssuanceContact.GetBreastPumpIssuanceContact(Pregnancy.Woman.ID)

            If issuanceContacts.Any Then
                m_IsBreastPumpPorvided = "Yes"
            Else
                m_IsBreastPumpPorvided = "No"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Parameterless constructor: all fields keep their defaults, so the strings are Nothing rather
    ''' than "(No Data)" or "No".
    ''' </summary>
    Public Sub New()

    End Sub

End Class


''' <summary>
''' Summary for one kind of contact: a list of dated detail rows and flags for the icon,
''' required/optional state, validity and visibility.
''' </summary>
Public Class ContactSummary
    Inherits ViewModelBase

    Public Property Type As String
        Get
            Return m_Type
        End Get
        Set(ByVal Value As String)
            m_Type = Value
            RaisePropertyChanged(NameOf(Type))
        End Set
    End Property
    Private m_Type As String

    Public Property URL As String
        Get
            Return m_URL
        End Get
        Set(ByVal Value As String)
            m_URL = Value
            ' IsURLAvailable is computed from m_URL, so both names are raised for it to refresh.
            RaisePropertyChanged(NameOf(URL), NameOf(IsURLAvailable))
        End Set
    End Property
    Private m_URL As String

    Public Property IsIconRequired As Boolean
        Get
            Return m_IsIconRequired
        End Get
        Set(ByVal Value As Boolean)
            m_IsIconRequired = Value
            RaisePropertyChanged(NameOf(IsIconRequired))
        End Set
    End Property
    Private m_IsIconRequired As Boolean = False

    Public Property IsContactOptional As Boolean
        Get
            Return m_IsContactOptional
        End Get
        Set(ByVal Value As Boolean)
            m_IsContactOptional = Value
            RaisePropertyChanged(NameOf(IsContactOptional))
        End Set
    End Property
    Private m_IsContactOptional As Boolean = False

    Public Property IsContactRequired As Boolean
        Get
            Return m_IsContactRequired
        End Get
        Set(ByVal Value As Boolean)
            m_IsContactRequired = Value
            RaisePropertyChanged(NameOf(IsContactRequired))
        End Set
    End Property
    Private m_IsContactRequired As Boolean

    Public Property IsContactValid As Boolean
        Get
            Return m_IsContactValid
        End Get
        Set(ByVal Value As Boolean)
            m_IsContactValid = Value
            RaisePropertyChanged(NameOf(IsContactValid))
        End Set
    End Property
    Private m_IsContactValid As Boolean

    ''' <summary>
    ''' Stored apart from IsContactValid; setting one does not change the other, so callers set
    ''' both.
    ''' </summary>
    Public Property IsContactNotValid As Boolean
        Get
            Return m_IsContactNotValid
        End Get
        Set(ByVal Value As Boolean)
            m_IsContactNotValid = Value
            RaisePropertyChanged(NameOf(IsContactNotValid))
        End Set
    End Property

    Private m_IsContactNotValid As Boolean = False

    Public Property IsContactVisible As Boolean
        Get
            Return m_IsContactVisible
        End Get
        Set(ByVal Value As Boolean)
            m_IsContactVisible = Value
            RaisePropertyChanged(NameOf(IsContactVisible))
        End Set
    End Property
    ''' <summary>
    ''' Visible by default; AddImmunizationContactDetails overwrites this flag on every call.
    ''' </summary>
    Private m_IsContactVisible As Boolean = True

    Public ReadOnly Property IsURLAvailable As Boolean
        Get
            ' Both Nothing and "" count as no URL.
            Return (Not String.IsNullOrEmpty(m_URL))
        End Get
    End Property

    ''' <summary>
    ''' Unlike the flag properties, this setter raises no PropertyChanged. The Add methods write to
    ''' whatever collection m_ContactDetails holds at the time of the call.
    ''' </summary>
    Public Property ContactDetails As ObservableCollection(Of ContactDetail)
        Get
            Return m_ContactDetails
        End Get
        Set(ByVal Value As ObservableCollection(Of ContactDetail))
            m_ContactDetails = Value
        End Set
    End Property
    Private m_ContactDetails As New ObservableCollection(Of ContactDetail)


    ''' <summary>
    ''' Appends one row per completed, scheduled or missed detail and one per refusal. When
    ''' Individual is given and certified, entries dated outside the active certification's
    ''' StartDate..EndDate (inclusive) are skipped; without it, all are kept. Contacts Nothing adds
    ''' nothing.
    ''' </summary>
    Public Sub AddNutritionEducationContactDetails(ByRef Contacts As List(Of Model.NutritionEducationContact), Optional ByRef Individual As Model.Individual = Nothing)
        Dim newDetail As ContactDetail
        Dim isNutritionEducationContactValid As Boolean = True

        If Contacts IsNot Nothing Then
            For Each contact As Model.NutritionEducationContact In Contacts
                For Each contactDetailTemp As Model.NutritionEducationContactDetail In contact.NutritionEducationContactDetails
                    ' Both bounds are inclusive. A completion date equal to EndDate is kept, while
                    ' one day after EndDate is skipped. The flag is reassigned for each detail, so
                    ' an earlier skipped entry does not affect the next one.
                    If Individual IsNot Nothing AndAlso Individual.IsCertified AndAlso (contactDetailTemp.CompletionDate < Individual.ActiveCertification.StartDate OrElse contactDetailTemp.CompletionDate > Individual.ActiveCertification.EndDate) Then
                        isNutritionEducationContactValid = False
                    Else
                        isNutritionEducationContactValid = True
                    End If
                    If isNutritionEducationContactValid Then
                        ' The status ID is converted to the enum so it can be matched against the
                        ' named statuses below.
                        Dim status As Model.AppointmentModule.NutritionEducationStatus = contactDetailTemp.NutritionEducationStatus.ID
                        Dim topic As String = contactDetailTemp.NutritionEducationTopicMethod.NutritionEducationTopic.Subject
                        Dim Detail As String = String.Empty

                        ' Each status chooses a different date field. A status not listed leaves
                        ' Detail empty, which gives a row text of " - topic".
                        Select Case status
                            Case Model.AppointmentModule.NutritionEducationStatus.CompletedAttended, Model.AppointmentModule.NutritionEducationStatus.CompletedBrochure
                                Detail = contactDetailTemp.CompletionDate.ToString("d")
                            Case Model.AppointmentModule.NutritionEducationStatus.Attend, Model.AppointmentModule.NutritionEducationStatus.Reschedule
                                Detail = contactDetailTemp.AppointmentDate.ToString("d")
                            Case Model.AppointmentModule.NutritionEducationStatus.Missed
                                Detail = contactDetailTemp.MissedDate.ToString("d")
                        End Select


                        newDetail = New ContactDetail() With {.Detail = String.Format("{0} - {1}", Detail, topic), .Status = contactDetailTemp.NutritionEducationStatus.Name}

                        ' Rows are deduplicated by text only. Two details with the same date and
                        ' topic but different statuses produce one row, and the first status added
                        ' is kept.
                        If Not m_ContactDetails.Any(Function(x) x.Detail = newDetail.Detail) Then
                            m_ContactDetails.Add(newDetail)
                        End If
                    End If
                Next
                For Each contactDetailTemp As Model.NutritionEducationContactRefusal In contact.NutritionEducationContactRefusals
                    ' Refusals use the same inclusive certification window, written as a positive
                    ' test. Unlike detail rows, they are added without a duplicate check.
                    If Individual IsNot Nothing AndAlso Individual.IsCertified Then
                        If contactDetailTemp.RefusedDate >= Individual.ActiveCertification.StartDate AndAlso contactDetailTemp.RefusedDate <= Individual.ActiveCertification.EndDate Then
                            ' The date is joined with & using its default string conversion, not
                            ' the "d" format used for the detail rows above.
                            newDetail = New ContactDetail() With {.Detail = contactDetailTemp.RefusedDate & " - (Refused)"}
                            m_ContactDetails.Add(newDetail)
                        End If
                    Else
                        newDetail = New ContactDetail() With {.Detail = contactDetailTemp.RefusedDate & " - (Refused)"}
                        m_ContactDetails.Add(newDetail)
                    End If

                Next

            Next
        End If
    End Sub

    ''' <summary>
    ''' Adds at most one immunization status row. No row is added when the application has no
    ''' ImmunizationContactID or when the status is not one of the three listed values.
    ''' </summary>
    Public Sub AddImmunizationContactDetails(ByRef Child As Model.Child)
        If Child IsNot Nothing Then
            If Child.Application.ImmunizationContactID.HasValue Then
                With Child.Application.ImmunizationContact
                    Select Case CType(.ctImmunizationStatusID, Tormevo.Model.ImmunizationContact.ImmunizationStatusEnum)
                        Case Tormevo.Model.ImmunizationContact.ImmunizationStatusEnum.Unknown
                            Me.ContactDetails.Add(New ContactDetail() With {.Detail = "Immunization Status: Unknown"})
                        Case Tormevo.Model.ImmunizationContact.ImmunizationStatusEnum.UpToDate
                            Me.ContactDetails.Add(New ContactDetail() With {.Detail = "Immunization Status: Up-to-Date"})
                        Case Tormevo.Model.ImmunizationContact.ImmunizationStatusEnum.NotUpToDate
                            Me.ContactDetails.Add(New ContactDetail() With {.Detail = "Immunization Status: Not-Up-to-Date"})
                    End Select
                End With
            End If
        End If

        ' Runs whether or not a row was added: a Nothing child hides the summary, and any other
        ' child shows it, even with no rows.
        Me.IsContactVisible = (Child IsNot Nothing)
    End Sub

End Class
