' Holds one participant's row on a food benefit issuance screen and works out, for up to four
' participation months, whether each month can be issued and what status text to show. Four
' index-aligned lists (eligibility, description, medical-documentation expiry and Medicaid expiry)
' line up with the participation months and the prepared food instruments passed in, so index i in
' each refers to the same month. UpdateEligibility rebuilds eligibility and descriptions from
' scratch, and Update, SetIsSelected and several property setters re-run it. Selection and
' attendance changes are also published through the event aggregator so other parts of the screen
' can react.
Imports Tormevo.Model

Public Class FoodInstrumentIssuanceHelper
    Inherits ViewModelBase

    ''' <summary>
    ''' Stores the inputs and computes the medical-documentation flags; eligibility is not evaluated
    ''' here, so the lists keep their defaults (all eligible, blank text) until UpdateEligibility
    ''' runs through Update, SetIsSelected or a setter. Selection starts from the issuance model's
    ''' own IsEnable value.
    ''' </summary>
    Sub New(FoodInstrumentIssuance As FoodInstrumentIssuance,
            Participations As IList(Of Participation),
            DelayedSignatureParticipations As IList(Of DelayedSignatureParticipation),
            PreparedFoodInstruments As IList(Of FoodInstrumentIssuancePreviewHelper),
            ParticipationMonths As IList(Of ParticipationMonth),
            AllowFourthMonthOfIssuance_ As Boolean)

        Me.AllowFourthMonthOfIssuance = AllowFourthMonthOfIssuance_
        m_IsSelected = FoodInstrumentIssuance.IsEnable
        m_FoodInstrumentIssuance = FoodInstrumentIssuance
        m_FoodInstrumentParticipations = Participations
        m_DelayedSignatureParticipations = DelayedSignatureParticipations

        m_PreparedFoodInstruments = PreparedFoodInstruments
        m_ParticipationMonths = ParticipationMonths

        ' Must follow the assignments above, since it indexes m_ParticipationMonths and
        ' m_PreparedFoodInstruments by the same month index.
        Me.UpdateMedicalDocumentationExpiry()

    End Sub
    Private m_FoodInstrumentIssuance As FoodInstrumentIssuance
    Private m_IsSelected As Boolean
    ''' <summary>
    ''' Local enable flag; the public IsEnable is True only when both this flag and the issuance
    ''' model's IsEnable are True. UpdateEligibility can clear it, and in this class only the
    ''' IsEnable setter can set it back.
    ''' </summary>
    Private m_IsEnable As Boolean = True
    Private m_ParticipationMonths As IList(Of ParticipationMonth)
    Private m_PreparedFoodInstruments As IList(Of FoodInstrumentIssuancePreviewHelper)
    Private m_FoodInstrumentParticipations As IList(Of Participation)
    Private m_DelayedSignatureParticipations As IList(Of DelayedSignatureParticipation)
    Private m_IsAttended As Boolean
    Private m_IsAttendedEnabled As Boolean

    ''' <summary>
    ''' Lazily built with four True slots, one for each possible participation month.
    ''' UpdateEligibility resets the slots for the months present and then narrows them.
    ''' </summary>
    Public ReadOnly Property IsEligibleForIssuanceMonthBenefits As IList(Of Boolean)
        Get
            If m_IsEligibleForIssuanceMonthBenefits Is Nothing Then
                m_IsEligibleForIssuanceMonthBenefits = New List(Of Boolean)()
                For i As Integer = 0 To 3
                    m_IsEligibleForIssuanceMonthBenefits.Add(True)
                Next
            End If
            Return m_IsEligibleForIssuanceMonthBenefits
        End Get
    End Property
    Private m_IsEligibleForIssuanceMonthBenefits As IList(Of Boolean)

    Public Property AllowFourthMonthOfIssuance As Boolean
        Get
            Return m_AllowFourthMonthOfIssuance
        End Get
        Set(value As Boolean)
            m_AllowFourthMonthOfIssuance = value
            RaisePropertyChanged("AllowFourthMonthOfIssuance")
        End Set
    End Property
    Private m_AllowFourthMonthOfIssuance As Boolean

    ''' <summary>
    ''' Four slots of status text, index-aligned with IsEligibleForIssuanceMonthBenefits; the last
    ''' rule in UpdateEligibility that writes a slot decides its text.
    ''' </summary>
    Public ReadOnly Property IssuanceMonthBenefitDescriptions As IList(Of String)
        Get
            If m_IssuanceMonthBenefitDescriptions Is Nothing Then
                m_IssuanceMonthBenefitDescriptions = New List(Of String)()
                For i As Integer = 0 To 3
                    m_IssuanceMonthBenefitDescriptions.Add(String.Empty)
                Next
            End If
            Return m_IssuanceMonthBenefitDescriptions
        End Get
    End Property
    Private m_IssuanceMonthBenefitDescriptions As IList(Of String)

    ''' <summary>
    ''' Filled by UpdateMedicalDocumentationExpiry; a True slot makes UpdateEligibility show
    ''' "Medical Doc Expired" and disable the row.
    ''' </summary>
    Public ReadOnly Property IsIssuanceMonthsMedicalDocExpired As IList(Of Boolean)
        Get
            If m_IsIssuanceMonthsMedicalDocExpired Is Nothing Then
                m_IsIssuanceMonthsMedicalDocExpired = New List(Of Boolean)()
                For i As Integer = 0 To 3
                    m_IsIssuanceMonthsMedicalDocExpired.Add(False)
                Next
            End If
            Return m_IsIssuanceMonthsMedicalDocExpired
        End Get
    End Property
    Private m_IsIssuanceMonthsMedicalDocExpired As IList(Of Boolean)

    ''' <summary>
    ''' Unlike the other lists, this one can be replaced as a whole. Assigning a new list re-runs
    ''' UpdateEligibility, but changing an element in place does not.
    ''' </summary>
    Public Property IsMedicaidExpired As IList(Of Boolean)
        Get
            If m_IsMedicaidExpired Is Nothing Then
                m_IsMedicaidExpired = New List(Of Boolean)()
                For i As Integer = 0 To 3
                    m_IsMedicaidExpired.Add(False)
                Next
            End If
            Return m_IsMedicaidExpired
        End Get
        Set(value As IList(Of Boolean))
            m_IsMedicaidExpired = value
            Me.UpdateEligibility()
        End Set
    End Property
    Private m_IsMedicaidExpired As IList(Of Boolean)

    ''' <summary>
    ''' Month index at which the dyad relationship starts to apply. The default -1 puts every index
    ''' from 0 up inside the relationship for the FBF/FFF, No Food Rx and Fully BF/Formula rules.
    ''' </summary>
    Public Property ParticipantRelationshipBeginsInMonthX As Int32 = -1
    Public Property IsFullyBreastFedInfant As Boolean = False
    Public Property IsFullyFormulaFeedingWoman As Boolean = False
    Public Property IsMomOf6MonthOldThatGetsTooMuchFormulaForThemToReceiveFood As Boolean = False
    Public Property IsNotLinkedToInfant As Boolean = False
    Public Property IsRestricted As Boolean = False

    ''' <summary>
    ''' Records of the linked dyad partner, read only by the fully breastfed / fully formula rule;
    ''' assigning them does not re-run UpdateEligibility.
    ''' </summary>
    Public Property DyadDelayedSignatureParticipations As List(Of DelayedSignatureParticipation)
    Public Property DyadParticipations As List(Of Participation)

    Public Property IsSelected() As Boolean
        Get
            Return m_IsSelected
        End Get
        Set(Value As Boolean)
            ' Eligibility is recomputed before the events are published, so subscribers see the
            ' updated descriptions; the first event carries the individual's ID, the second
            ' carries no payload.
            Me.SetIsSelected(Value)
            EventAggregatorservice.EventService.GetEvent(Of FoodInstrumentIssuanceHelperOnIssueSelectionChangedEvent).Publish(m_FoodInstrumentIssuance.Individual.ID)
            EventAggregatorservice.EventService.GetEvent(Of FoodBenefitsIssueSelectionChangeEvent).Publish(Nothing)
        End Set
    End Property
    Public Property IsEnable() As Boolean
        Get
            Return Me.m_IsEnable And m_FoodInstrumentIssuance.IsEnable
        End Get
        Set(Value As Boolean)
            m_IsEnable = Value
            RaisePropertyChanged("IsEnable")
        End Set
    End Property
    Public Property IsAttended As Boolean
        Get
            Return m_IsAttended
        End Get
        Set(value As Boolean)
            m_IsAttended = value
            ' Subscribers are notified before PropertyChanged is raised.
            EventAggregatorservice.EventService.GetEvent(Of AttendeesSelectionChangeEvent).Publish(Nothing)
            RaisePropertyChanged("IsAttended")
        End Set
    End Property
    Public Property IsAttendedEnabled As Boolean
        Get
            Return m_IsAttendedEnabled
        End Get
        Set(Value As Boolean)
            m_IsAttendedEnabled = Value
            RaisePropertyChanged("IsAttendedEnabled")
        End Set
    End Property
    Public ReadOnly Property ParticipantName() As String
        Get
            Return m_FoodInstrumentIssuance.Individual.FullName
        End Get
    End Property

    Public Property IssuanceFrequency() As Lookup.IssuanceFrequency
        Get
            ' Maps the model's frequency to the configured lookup item with the same model ID,
            ' giving Nothing when the configuration has no match.
            Return ConfigurationVM.IssuanceFrequency.Select(Function(_Item) _Item).Where(Function(_Item) _Item.IssuanceFrequencyModel.ID = m_FoodInstrumentIssuance.IssuanceFrequency.ID).FirstOrDefault()
        End Get
        Set(Value As Lookup.IssuanceFrequency)
            ' Writes through to the issuance model, so the frequency trimming in UpdateEligibility
            ' uses the new NumberOfMonths.
            m_FoodInstrumentIssuance.IssuanceFrequency = Value.IssuanceFrequencyModel
            UpdateEligibility()
            RaisePropertyChanged("IssuanceFrequency")
        End Set
    End Property
    Public ReadOnly Property CertificationEndDate() As Date?
        Get
            If m_FoodInstrumentIssuance.Certification IsNot Nothing Then
                Return m_FoodInstrumentIssuance.Certification.TheEffectiveEndDate
            Else
                ' With no certification, UpdateEligibility also marks every month Not Eligible.
                Return Nothing
            End If

        End Get
    End Property
    Public ReadOnly Property WICCategory() As String
        Get
            Return m_FoodInstrumentIssuance.Individual.GetWICCategoryName()
        End Get
    End Property
    Public Property FoodInstrumentParticipations() As IList(Of Participation)
        Get
            Return m_FoodInstrumentParticipations
        End Get
        Set(Value As IList(Of Participation))
            m_FoodInstrumentParticipations = Value
            UpdateEligibility()
        End Set
    End Property
    Public Property DelayedSignatureParticipations() As IList(Of DelayedSignatureParticipation)
        Get
            Return m_DelayedSignatureParticipations
        End Get
        Set(Value As IList(Of DelayedSignatureParticipation))
            m_DelayedSignatureParticipations = Value
            UpdateEligibility()
        End Set
    End Property
    Public Property FirstBenefitProration() As ProrationRule
        Get
            Return m_FoodInstrumentIssuance.FirstBenefitProration
        End Get
        Set(Value As ProrationRule)
            m_FoodInstrumentIssuance.FirstBenefitProration = Value
            UpdateEligibility()
        End Set
    End Property
    Public ReadOnly Property FoodInstrumentIssuance() As FoodInstrumentIssuance
        Get
            Return m_FoodInstrumentIssuance
        End Get
    End Property

    ''' <summary>
    ''' Replaces the month data and the first-month proration, then re-evaluates. The assignments
    ''' must come before UpdateEligibility because it indexes both lists. The medical-documentation
    ''' flags computed in the constructor are left unchanged.
    ''' </summary>
    Public Sub Update(PreparedFoodInstruments As IList(Of FoodInstrumentIssuancePreviewHelper), ParticipationMonths As IList(Of ParticipationMonth), FirstBenefitProration As ProrationRule)
        m_PreparedFoodInstruments = PreparedFoodInstruments
        m_ParticipationMonths = ParticipationMonths
        m_FoodInstrumentIssuance.FirstBenefitProration = FirstBenefitProration
        UpdateEligibility()
    End Sub

    ''' <summary>
    ''' Changes selection and re-evaluates without publishing the aggregator events that the
    ''' IsSelected setter sends.
    ''' </summary>
    Public Sub SetIsSelected(Value As Boolean)
        m_IsSelected = Value
        UpdateEligibility()
        RaisePropertyChanged("IsSelected")
    End Sub
    Private Sub UpdateMedicalDocumentationExpiry()

        ' Relies on m_PreparedFoodInstruments having at least as many entries as there are
        ' participation months, with entry i holding the FDTU date of month i.
        For i As Integer = 0 To m_ParticipationMonths.Count() - 1
            Me.IsIssuanceMonthsMedicalDocExpired(i) = Me.IsMedicalDocumentationExpired(m_PreparedFoodInstruments(i).FDTU, m_FoodInstrumentIssuance.RetrieveFoodPrescription(m_PreparedFoodInstruments(i).FDTU))
        Next

    End Sub
    ''' <summary>
    ''' True only when a prescription exists, contains medical foods and reports its medical
    ''' documentation as expired; a missing prescription counts as not expired.
    ''' </summary>
    Private Function IsMedicalDocumentationExpired(FDTU As Date, ByVal FoodPrescription As FoodPrescription) As Boolean
        If FoodPrescription IsNot Nothing Then
            If FoodPrescription.HasMedicalFoods() = True Then
                Return FoodPrescription.IsExpiredMedicalDocumentation
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    Private Function IsDelayedSignature(ParticipationMonthID As Int32) As Boolean
        ' -1 covers a missing or empty list, which gives False just as a zero count does.
        Dim Count As Int32 = -1
        If m_DelayedSignatureParticipations IsNot Nothing Then
            ' Only non-deleted entries for this operational month are counted.
            If m_DelayedSignatureParticipations.Count <> 0 Then Count = m_DelayedSignatureParticipations.Where(Function(_Item) _Item.OperationalParticipationMonthID = ParticipationMonthID And _Item.IsDeleted = False).Count()
        End If

        Return Count > 0
    End Function
    ''' <summary>
    ''' Same shape as IsDelayedSignature, but over issued participations.
    ''' </summary>
    Private Function IsParticipated(ParticipationMonthID As Int32) As Boolean
        Dim Count As Int32 = -1
        If m_FoodInstrumentParticipations IsNot Nothing Then
            If m_FoodInstrumentParticipations.Count <> 0 Then
                Count = m_FoodInstrumentParticipations.Where(Function(_Item) _Item.OperationalParticipationMonthID = ParticipationMonthID And _Item.IsDeleted = False).Count()
            End If
        End If

        Return Count > 0
    End Function
    ''' <summary>
    ''' Dyad variant: True if the partner has a delayed signature or a participation for the month.
    ''' Participations are checked only when no delayed signature matched. Entries match on month ID
    ''' alone, with no IsDeleted filter.
    ''' </summary>
    Private Function IsParticipated(ParticipationMonthID As Int32, DelayedSignatureParticipations As List(Of DelayedSignatureParticipation), Participations As List(Of Participation)) As Boolean
        ' Nothing for a Boolean is False, so missing or empty lists give False.
        Dim participated As Boolean = Nothing
        If DelayedSignatureParticipations IsNot Nothing Then
            If DelayedSignatureParticipations.Count <> 0 Then participated = DelayedSignatureParticipations.Exists(Function(e) e.OperationalParticipationMonthID = ParticipationMonthID)
        End If
        If Not participated Then
            If Participations IsNot Nothing Then
                If Participations.Count <> 0 Then
                    participated = Participations.Exists(Function(e) e.OperationalParticipationMonthID = ParticipationMonthID)
                End If
            End If

        End If
        Return participated
    End Function
    ''' <summary>
    ''' A month counts as lacking a prescription when none is retrieved for its FDTU date or the
    ''' retrieved one is not established.
    ''' </summary>
    Private Function HasNoFoodPrescriptionForIssuanceMonthBenefit(Index As Integer) As Boolean
        Dim Foodprescription As FoodPrescription = m_FoodInstrumentIssuance.RetrieveFoodPrescription(m_PreparedFoodInstruments(Index).FDTU)
        If Foodprescription Is Nothing Then
            Return True
        Else
            Return Not Foodprescription.IsFoodPrescriptionEstablished()
        End If
    End Function
    ''' <summary>
    ''' Runs a fixed sequence of rules over the months. Most rules touch only months that are still
    ''' eligible, so the first rule that rejects a month settles its eligibility, while later rules
    ''' can still overwrite its text. AnyRestrictions forces the row disabled and deselected.
    ''' </summary>
    Public Sub UpdateEligibility(Optional AnyRestrictions As Boolean = False)
        ' These resets cover every participation month, but the rules below stop at
        ' ParticipationMonthCount. A fourth month that is present but not allowed is marked
        ' Not Selected below.
        For i As Integer = 0 To Me.m_ParticipationMonths.Count() - 1
            Me.IsEligibleForIssuanceMonthBenefits(i) = True
        Next

        For i As Integer = 0 To Me.m_ParticipationMonths.Count() - 1
            Me.IssuanceMonthBenefitDescriptions(i) = String.Empty
        Next

        ' Offset widens the frequency window by one month when a fourth month is allowed;
        ' otherwise a fourth month is dropped from evaluation.
        Dim Offset As Integer = 0
        Dim ParticipationMonthCount = Me.m_ParticipationMonths.Count()
        If Me.m_AllowFourthMonthOfIssuance Then
            Offset = 1
        Else
            If ParticipationMonthCount = 4 Then
                ParticipationMonthCount = 3
                Me.IsEligibleForIssuanceMonthBenefits(3) = False
                Me.IssuanceMonthBenefitDescriptions(3) = "Not Selected"
            End If
        End If

        For i As Integer = 0 To ParticipationMonthCount - 1
            If Me.IsParticipated(Me.m_ParticipationMonths(i).ID) Then
                Me.IsEligibleForIssuanceMonthBenefits(i) = False
                Me.IssuanceMonthBenefitDescriptions(i) = "Issued"
            End If
        Next
        ' Runs after the Issued loop without checking eligibility, so a month with both a
        ' participation and a pending signature shows Signature Pending.
        For i As Integer = 0 To ParticipationMonthCount - 1
            If Me.IsDelayedSignature(Me.m_ParticipationMonths(i).ID) Then
                Me.IsEligibleForIssuanceMonthBenefits(i) = False
                Me.IssuanceMonthBenefitDescriptions(i) = "Signature Pending"
            End If
        Next

        If Me.m_FoodInstrumentIssuance.Certification IsNot Nothing Then
            For i As Integer = 0 To ParticipationMonthCount - 1
                ' A wait-listed certification blocks every month that is still eligible.
                If Me.IsEligibleForIssuanceMonthBenefits(i) AndAlso Me.m_FoodInstrumentIssuance.Certification.IsOnWaitList Then
                    Me.IsEligibleForIssuanceMonthBenefits(i) = False
                    Me.IssuanceMonthBenefitDescriptions(i) = "On Waiting List"
                End If
            Next
        End If

        If Me.m_FoodInstrumentIssuance.Certification IsNot Nothing Then

            For i As Integer = 0 To ParticipationMonthCount - 1
                ' A month whose instrument FDTU date falls after the certification's effective end
                ' date is not eligible.
                If Me.IsEligibleForIssuanceMonthBenefits(i) AndAlso Me.m_PreparedFoodInstruments(i).FDTU > Me.m_FoodInstrumentIssuance.Certification.TheEffectiveEndDate Then
                    Me.IsEligibleForIssuanceMonthBenefits(i) = False
                    Me.IssuanceMonthBenefitDescriptions(i) = "Not Eligible"
                End If
            Next
        Else
            For i As Integer = 0 To ParticipationMonthCount - 1
                Me.IsEligibleForIssuanceMonthBenefits(i) = False
                Me.IssuanceMonthBenefitDescriptions(i) = "Not Eligible"
            Next
        End If

        ' Applies only to fully breastfed infants or fully formula feeding women whose partner has
        ' at least one record of either kind.
        If (Me.IsFullyBreastFedInfant OrElse Me.IsFullyFormulaFeedingWoman) AndAlso ((Me.DyadDelayedSignatureParticipations IsNot Nothing AndAlso Me.DyadDelayedSignatureParticipations.Count() <> 0) OrElse (Me.DyadParticipations IsNot Nothing AndAlso Me.DyadParticipations.Count() <> 0)) Then
            For i As Integer = 0 To ParticipationMonthCount - 1
                If Me.IsEligibleForIssuanceMonthBenefits(i) AndAlso Me.IsParticipated(Me.m_ParticipationMonths(i).ID, Me.DyadDelayedSignatureParticipations, Me.DyadParticipations) Then
                    ' Months before the relationship start keep their eligibility; with the
                    ' default -1, every month qualifies.
                    If i >= Me.ParticipantRelationshipBeginsInMonthX Then
                        Me.IsEligibleForIssuanceMonthBenefits(i) = False
                        If Me.IsFullyBreastFedInfant Then
                            Me.IssuanceMonthBenefitDescriptions(i) = "FBF*"
                        Else
                            Me.IssuanceMonthBenefitDescriptions(i) = "FFF*"
                        End If
                    End If
                End If
            Next
        End If

        For i As Integer = 0 To ParticipationMonthCount - 1
            If Me.IsEligibleForIssuanceMonthBenefits(i) Then
                ' Applies only to women not linked to an infant, checked against the prescription
                ' for the month's FDTU date.
                If Me.IsNotLinkedToInfant AndAlso FoodPrescription.IsMomOf6MonthOldAndIsPrescribedTooMuchFood(Me.m_FoodInstrumentIssuance.Individual, Me.m_PreparedFoodInstruments(i).FDTU, Me.m_FoodInstrumentIssuance.RetrieveFoodPrescription(Me.m_PreparedFoodInstruments(i).FDTU), Me.m_FoodInstrumentIssuance.Certification) Then
                    Me.IssuanceMonthBenefitDescriptions(i) = "Invalid Food Rx"
                    Me.IsEligibleForIssuanceMonthBenefits(i) = False
                End If
            End If
        Next

        ' Stays True when ParticipationMonthCount is 0, because the loop never runs.
        Dim AllHaveNoFoodPrescriptionForIssuance As Boolean = True
        For i As Integer = 0 To ParticipationMonthCount - 1
            If Me.HasNoFoodPrescriptionForIssuanceMonthBenefit(i) = False Then
                AllHaveNoFoodPrescriptionForIssuance = False
                Exit For
            End If
        Next
        ' In VB, And binds tighter than Or, so this reads (no month has a prescription And not
        ' FBF/FFF) Or AnyRestrictions. m_IsSelected is set directly so that UpdateEligibility is
        ' not re-entered and no selection events are published.
        If AllHaveNoFoodPrescriptionForIssuance And Not (Me.IsFullyBreastFedInfant Or Me.IsFullyFormulaFeedingWoman) Or AnyRestrictions Then
            Me.IsEnable = False
            m_IsSelected = False
            RaisePropertyChanged("IsSelected")
        End If

        ' Once the row is deselected, by the user or by the block above, every month that is still
        ' eligible becomes Not Selected.
        If Me.IsSelected = False Then
            For i As Integer = 0 To ParticipationMonthCount - 1
                If Me.IsEligibleForIssuanceMonthBenefits(i) Then
                    Me.IssuanceMonthBenefitDescriptions(i) = "Not Selected"
                    Me.IsEligibleForIssuanceMonthBenefits(i) = False
                End If
            Next
        End If

        ' Starts at 1, so frequency never trims the first month. Example: NumberOfMonths 2 with
        ' Offset 0 keeps index 1 (2 < 2 is False) and drops index 2 (2 < 3). With Offset 1 and
        ' NumberOfMonths 3, index 3 survives because 4 < 4 is False.
        For i As Integer = 1 To ParticipationMonthCount - 1
            If Me.IsEligibleForIssuanceMonthBenefits(i) AndAlso (Me.m_FoodInstrumentIssuance.IssuanceFrequency.NumberOfMonths + Offset < (i + 1) Or Me.IsSelected = False) Then
                Me.IsEligibleForIssuanceMonthBenefits(i) = False
                Me.IssuanceMonthBenefitDescriptions(i) = "Not Selected"
            End If
        Next

        For i As Integer = 0 To ParticipationMonthCount - 1
            If Me.IsEligibleForIssuanceMonthBenefits(i) And Me.HasNoFoodPrescriptionForIssuanceMonthBenefit(i) Then
                ' A missing prescription is accepted only for FBF/FFF participants from the
                ' relationship month on. Example: with the relationship starting at month 2, a
                ' fully breastfed infant with no prescription in months 1 and 2 gets No Food Rx in
                ' month 1 only.
                If (i < Me.ParticipantRelationshipBeginsInMonthX) OrElse ((Not Me.IsFullyBreastFedInfant) AndAlso (Not Me.IsFullyFormulaFeedingWoman)) Then
                    Me.IssuanceMonthBenefitDescriptions(i) = "No Food Rx"
                    Me.IsEligibleForIssuanceMonthBenefits(i) = False
                End If
            End If
        Next

        For i As Integer = 0 To ParticipationMonthCount - 1
            If Me.IsEligibleForIssuanceMonthBenefits(i) Then
                ' Reads the caller-supplied Medicaid flags by the same month index.
                If Me.IsMedicaidExpired(i) Then
                    Me.IssuanceMonthBenefitDescriptions(i) = "Medicaid Expired"
                    Me.IsEligibleForIssuanceMonthBenefits(i) = False
                End If
            End If
        Next

        ' Months that survive get display text: month 0 uses the proration description when one is
        ' set, other months use Full. From the relationship month on, Fully BF or Fully Formula
        ' Fed replaces it.
        For i As Integer = 0 To ParticipationMonthCount - 1
            If Me.IsEligibleForIssuanceMonthBenefits(i) Then
                If i = 0 AndAlso Me.m_FoodInstrumentIssuance.FirstBenefitProration IsNot Nothing Then
                    Me.IssuanceMonthBenefitDescriptions(i) = Me.m_FoodInstrumentIssuance.FirstBenefitProration.ProrationDescription
                Else
                    Me.IssuanceMonthBenefitDescriptions(i) = "Full"

                End If

                If Me.IsFullyBreastFedInfant And i >= Me.ParticipantRelationshipBeginsInMonthX Then
                    Me.IssuanceMonthBenefitDescriptions(i) = "Fully BF"
                ElseIf (Me.IsFullyFormulaFeedingWoman Or Me.IsMomOf6MonthOldThatGetsTooMuchFormulaForThemToReceiveFood) And i >= Me.ParticipantRelationshipBeginsInMonthX Then
                    Me.IssuanceMonthBenefitDescriptions(i) = "Fully Formula Fed"
                End If
            End If
        Next


        For i As Integer = 0 To ParticipationMonthCount - 1
            ' Checked regardless of eligibility, so this text overrides any earlier status, and
            ' the whole row is disabled.
            If Me.IsIssuanceMonthsMedicalDocExpired(i) Then
                Me.IssuanceMonthBenefitDescriptions(i) = "Medical Doc Expired"
                Me.IsEnable = False

                If Me.AllowFourthMonthOfIssuance Then
                    ' An expired month inside the frequency window clears eligibility for every
                    ' month. Example: with lookup ID 2 and no fourth month, this triggers for
                    ' indexes 0 and 1; with a fourth month allowed, it triggers for indexes 0 to
                    ' 2.
                    If i <= Me.IssuanceFrequency.ID Then
                        For x As Integer = 0 To ParticipationMonthCount - 1
                            Me.IsEligibleForIssuanceMonthBenefits(x) = False
                        Next
                    End If
                Else
                    If i <= (Me.IssuanceFrequency.ID - 1) Then
                        For x As Integer = 0 To ParticipationMonthCount - 1
                            Me.IsEligibleForIssuanceMonthBenefits(x) = False
                        Next
                    End If
                End If

            End If
        Next


        ' Only the description list is announced; the eligibility list changes in place without a
        ' notification of its own.
        RaisePropertyChanged("IssuanceMonthBenefitDescriptions")
    End Sub
End Class
