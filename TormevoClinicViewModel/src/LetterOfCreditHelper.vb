' Wraps a LetterOfCredit model for editing. Each setter writes straight into the wrapped object
' and sets PageIsDirty. Only AuthorizedAmount also publishes an event so listeners can react to a
' new amount. No field is validated here.
Imports Tormevo.Model

Public Class LetterOfCreditHelper
    Inherits ViewModelBase

    ''' <summary>
    ''' A new letter starts with both dates set to today, and .Date drops the time part.
    ''' </summary>
    Sub New()
        m_LetterOfCredit = New Tormevo.Model.LetterOfCredit
        m_LetterOfCredit.EffectiveDate = TormevoDate.Today.Date
        m_LetterOfCredit.ReceivedDate = TormevoDate.Today.Date
    End Sub

    ''' <summary>
    ''' The passed letter keeps its own dates. Edits go into this same instance, which the
    ''' LetterOfCredit property returns.
    ''' </summary>
    Sub New(ByVal LOC As Tormevo.Model.LetterOfCredit)
        m_LetterOfCredit = LOC
    End Sub

    Private m_LetterOfCredit As Tormevo.Model.LetterOfCredit

    Public ReadOnly Property LetterOfCredit() As Tormevo.Model.LetterOfCredit
        Get
            Return m_LetterOfCredit
        End Get
    End Property

    Public Property TrackingNumber() As Integer
        Get
            Return m_LetterOfCredit.TrackingNumber
        End Get
        Set(ByVal value As Integer)
            m_LetterOfCredit.TrackingNumber = value
            Me.PageIsDirty = True
        End Set
    End Property

    Public Property AmendmentNumber() As Integer
        Get
            Return m_LetterOfCredit.AmendmentNumber
        End Get
        Set(ByVal value As Integer)
            m_LetterOfCredit.AmendmentNumber = value
            Me.PageIsDirty = True
        End Set
    End Property

    Public Property AuthorizedAmount() As Integer
        Get
            Return m_LetterOfCredit.AuthorizedAmount
        End Get
        Set(ByVal value As Integer)
            m_LetterOfCredit.AuthorizedAmount = value
            Me.PageIsDirty = True
            ' This is the only setter here that notifies other view models. The payload is
            ' Nothing, so listeners must read the amount back themselves.
            EventAggregatorservice.EventService.GetEvent(Of LetterOfCreditAuthorizedAmountUpdateEvent).Publish(Nothing)
        End Set
    End Property

    Public Property EffectiveDate() As Date
        Get
            Return m_LetterOfCredit.EffectiveDate
        End Get
        Set(ByVal value As Date)
            m_LetterOfCredit.EffectiveDate = value
            Me.PageIsDirty = True
        End Set
    End Property

    Public Property ReceivedDate() As Date
        Get
            Return m_LetterOfCredit.ReceivedDate
        End Get
        Set(ByVal value As Date)
            m_LetterOfCredit.ReceivedDate = value
            Me.PageIsDirty = True
        End Set
    End Property
End Class
