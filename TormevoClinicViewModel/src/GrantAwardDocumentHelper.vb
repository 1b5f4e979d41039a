' Wraps a GrantAwardDocument model for editing: every property reads from and writes into the
' wrapped document, and most setters also set PageIsDirty and publish a
' GrantAwardDocumentUpdateEvent through the shared event aggregator. Required-field checks on
' amendment number, effective date, received date and award amount go through Validate, which
' clears a property's earlier errors before checking it again. IsEstimate turns the amendment and
' date checks off or back on. CheckPreSaveValidation forces a check on any field the user never
' edited by assigning its current value back through its setter.
Imports Tormevo.Clinic.ViewModel.EventAggregatorservice
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model

Public Class GrantAwardDocumentHelper
    Inherits ViewModelBase

    ''' <summary>
    ''' Edits made through this helper go into the passed document itself, which the
    ''' GrantAwardDocument property hands back out.
    ''' </summary>
    Public Sub New(ByVal GAD As GrantAwardDocument)
        m_GrantAwardDocument = GAD
    End Sub

    Public Sub New()
        m_GrantAwardDocument = New GrantAwardDocument
    End Sub

    Public ReadOnly Property ID() As Integer
        Get
            Return m_GrantAwardDocument.ID
        End Get
    End Property

    Private m_GrantAwardDocument As GrantAwardDocument

    Public ReadOnly Property GrantAwardDocument() As GrantAwardDocument
        Get
            Return m_GrantAwardDocument
        End Get
    End Property

    Public Property AmendmentNumber() As Nullable(Of Integer)
        Get
            Return m_GrantAwardDocument.AmendmentNumber
        End Get
        Set(ByVal value As Nullable(Of Integer))
            m_GrantAwardDocument.AmendmentNumber = value
            Validate("AmendmentNumber")
            Me.PageIsDirty = True
            ' Documents whose ID is still 0 get no update event. The value is still stored,
            ' validated and marked dirty.
            If m_GrantAwardDocument.ID <> 0 Then
                ' The payload is Nothing, so listeners learn only that something changed and must
                ' read the values themselves.
                EventAggregatorservice.EventService.GetEvent(Of GrantAwardDocumentUpdateEvent).Publish(Nothing)
            End If
        End Set
    End Property

    Public Property EffectiveDate() As Nullable(Of Date)
        Get
            Return m_GrantAwardDocument.EffectiveDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            m_GrantAwardDocument.EffectiveDate = value
            Validate("EffectiveDate")
            Me.PageIsDirty = True
            If m_GrantAwardDocument.ID <> 0 Then
                EventAggregatorservice.EventService.GetEvent(Of GrantAwardDocumentUpdateEvent).Publish(Nothing)
            End If
        End Set
    End Property

    Public Property ReceivedDate() As Nullable(Of Date)
        Get
            Return m_GrantAwardDocument.ReceivedDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            m_GrantAwardDocument.ReceivedDate = value
            Validate("ReceivedDate")
            Me.PageIsDirty = True
            If m_GrantAwardDocument.ID <> 0 Then
                EventAggregatorservice.EventService.GetEvent(Of GrantAwardDocumentUpdateEvent).Publish(Nothing)
            End If
        End Set
    End Property

    Public Property GrantAwardAmount() As Decimal
        Get
            Return m_GrantAwardDocument.GrantAwardAmount
        End Get
        Set(ByVal value As Decimal)
            m_GrantAwardDocument.GrantAwardAmount = value
            Validate("GrantAwardAmount")
            Me.PageIsDirty = True
            ' Unlike the other setters, this publishes whatever the ID is, and sends the new
            ' amount (read back through the getter) as the payload.
            EventAggregatorservice.EventService.GetEvent(Of GrantAwardDocumentUpdateEvent).Publish(Me.GrantAwardAmount)
        End Set
    End Property

    Public Property GrantAwardAmountChange() As Decimal
        Get
            Return m_GrantAwardDocument.GrantAwardAmountChange
        End Get
        Set(ByVal value As Decimal)
            m_GrantAwardDocument.GrantAwardAmountChange = value
            ' Only raises PropertyChanged, with no validation, dirty flag or update event.
            RaisePropertyChanged("GrantAwardAmountChange")
        End Set
    End Property

    Public Property AdministrativeGrantPerPerson() As Nullable(Of Decimal)
        Get
            Return m_GrantAwardDocument.AdministrativeGrantPerPerson
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            ' This setter and the four after it skip validation, so these fields are never
            ' reported as missing.
            m_GrantAwardDocument.AdministrativeGrantPerPerson = value
            Me.PageIsDirty = True
            If m_GrantAwardDocument.ID <> 0 Then
                EventAggregatorservice.EventService.GetEvent(Of GrantAwardDocumentUpdateEvent).Publish(Nothing)
            End If
        End Set
    End Property

    Public Property ProjectedAverageParticipation() As Nullable(Of Integer)
        Get
            Return m_GrantAwardDocument.ProjectedAverageParticipation
        End Get
        Set(ByVal value As Nullable(Of Integer))
            m_GrantAwardDocument.ProjectedAverageParticipation = value
            Me.PageIsDirty = True
            If m_GrantAwardDocument.ID <> 0 Then
                EventAggregatorservice.EventService.GetEvent(Of GrantAwardDocumentUpdateEvent).Publish(Nothing)
            End If
        End Set
    End Property

    Public Property NSABreastfeedingTarget() As Nullable(Of Decimal)
        Get
            Return m_GrantAwardDocument.NSABreastfeedingTarget
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            m_GrantAwardDocument.NSABreastfeedingTarget = value
            Me.PageIsDirty = True
            If m_GrantAwardDocument.ID <> 0 Then
                EventAggregatorservice.EventService.GetEvent(Of GrantAwardDocumentUpdateEvent).Publish(Nothing)
            End If
        End Set
    End Property

    Public Property AppropriationID() As Nullable(Of Integer)
        Get
            Return m_GrantAwardDocument.AppropriationID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            m_GrantAwardDocument.AppropriationID = value
            Me.PageIsDirty = True
            If m_GrantAwardDocument.ID <> 0 Then
                EventAggregatorservice.EventService.GetEvent(Of GrantAwardDocumentUpdateEvent).Publish(Nothing)
            End If
        End Set
    End Property

    Public Property AppropriationTitle() As String
        Get
            Return m_GrantAwardDocument.AppropriationTitle
        End Get
        Set(ByVal value As String)
            m_GrantAwardDocument.AppropriationTitle = value
            Me.PageIsDirty = True
            If m_GrantAwardDocument.ID <> 0 Then
                EventAggregatorservice.EventService.GetEvent(Of GrantAwardDocumentUpdateEvent).Publish(Nothing)
            End If
        End Set
    End Property

    Public Property IsEstimate() As Boolean
        Get
            Return m_GrantAwardDocument.IsEstimate
        End Get
        Set(ByVal value As Boolean)
            m_GrantAwardDocument.IsEstimate = value
            ' Leaving estimate mode checks the three fields again at once, so gaps show up
            ' immediately. Entering it clears their errors. For example, with EffectiveDate empty,
            ' setting IsEstimate to True removes its error and setting it back to False adds the
            ' error again.
            If IsEstimate = False Then
                Validate("AmendmentNumber")
                Validate("EffectiveDate")
                Validate("ReceivedDate")
            Else
                ClearValidationErrors("AmendmentNumber")
                ClearValidationErrors("EffectiveDate")
                ClearValidationErrors("ReceivedDate")
            End If
            Me.PageIsDirty = True
            ' Publishes whatever the ID is, unlike most setters.
            EventAggregatorservice.EventService.GetEvent(Of GrantAwardDocumentUpdateEvent).Publish(Nothing)
        End Set
    End Property


    ''' <summary>
    ''' Because errors are cleared first, each call reflects only the current value and errors never
    ''' pile up. A name not listed below just has its errors cleared.
    ''' </summary>
    Private Sub Validate(ByVal PropertyName As String)
        ClearValidationErrors(PropertyName)
        Select Case PropertyName
            Case "AmendmentNumber"
                ' HasValue is tested first, so a missing value and a negative one both fail, while
                ' 0 passes. For example, Nothing and -1 are errors, and 0 and 3 are not.
                If Not AmendmentNumber.HasValue OrElse AmendmentNumber < 0 Then
                    AddValidationError("AmendmentNumber", StringTable.Finance.Grant.GrantAwardDocument.ValidationErrorMessages.AmendmentNumberRequired, MessageType.Erratum)
                End If
            Case "GrantAwardAmount"
                ' Only an amount of exactly 0 fails, so 0 is an error while -5 and 100 pass.
                If Me.GrantAwardAmount = 0 Then
                    AddValidationError("GrantAwardAmount", StringTable.Finance.Grant.GrantAwardDocument.ValidationErrorMessages.AuthorizedAmountRequired, MessageType.Erratum)
                End If
            Case "EffectiveDate"
                If Not EffectiveDate.HasValue Then
                    AddValidationError("EffectiveDate", StringTable.Finance.Grant.GrantAwardDocument.ValidationErrorMessages.EffectiveDateRequired, MessageType.Erratum)
                End If
            Case "ReceivedDate"
                If Not ReceivedDate.HasValue Then
                    AddValidationError("ReceivedDate", StringTable.Finance.Grant.GrantAwardDocument.ValidationErrorMessages.ReceivedDateRequired, MessageType.Erratum)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Assigning a field to itself runs its full setter. That validates it, but also sets
    ''' PageIsDirty and may publish an update event even though nothing changed. In estimate mode
    ''' the three optional fields just have their errors cleared. The award amount is checked in
    ''' either mode.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        If Me.IsEstimate = False Then
            If Not Me.HasBeenValidated("AmendmentNumber") Then Me.AmendmentNumber = Me.m_GrantAwardDocument.AmendmentNumber
            If Not Me.HasBeenValidated("EffectiveDate") Then Me.EffectiveDate = Me.m_GrantAwardDocument.EffectiveDate
            If Not Me.HasBeenValidated("ReceivedDate") Then Me.ReceivedDate = Me.m_GrantAwardDocument.ReceivedDate
        Else
            ClearValidationErrors("AmendmentNumber")
            ClearValidationErrors("EffectiveDate")
            ClearValidationErrors("ReceivedDate")
        End If
        If Not Me.HasBeenValidated("GrantAwardAmount") Then Me.GrantAwardAmount = Me.m_GrantAwardDocument.GrantAwardAmount
    End Sub

    ''' <summary>
    ''' Writes straight to the model with no validation, dirty flag or event. Use it for setting the
    ''' value from code, not for user edits.
    ''' </summary>
    Public Sub SetAmendmentNumber(ByVal Value As Integer)
        m_GrantAwardDocument.AmendmentNumber = Value
    End Sub
End Class
