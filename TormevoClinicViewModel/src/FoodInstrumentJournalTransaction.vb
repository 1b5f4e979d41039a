Imports Tormevo.Model

''' <summary>
''' Journal of the transactions of one food instrument: one journal entry, filled once from a
''' JournalTransactionHistory row.
''' </summary>
Public Class FoodInstrumentJournalTransaction
    Inherits ViewModelBase

    Private m_FamilyID As String
    Private m_SerialNumber As String
    Private m_ActivityDate As Date
    Private m_ActivityDescription As String
    Private m_ParticipantName As String
    Private m_StaffName As String
    Private m_VendorName As String
    Private m_VendorWicId As String

    ''' <summary>
    ''' Leaves every field at its default: the strings are Nothing and ActivityDate is Date.MinValue
    ''' until Initialize is called.
    ''' </summary>
    Sub New()
    End Sub

    ''' <summary>
    ''' Fills the entry at once from the history row, so the read-only properties below have values
    ''' as soon as the object exists.
    ''' </summary>
    Sub New(FoodInstrumentDetail As JournalTransactionHistory)
        Initialize(FoodInstrumentDetail)
    End Sub

    ''' <summary>
    ''' The family and the activity come from the row; the food instrument's serial number is the
    ''' row's additional information.
    ''' </summary>
    Sub Initialize(_FoodInstrumentDetail As JournalTransactionHistory)
        m_FamilyID = _FoodInstrumentDetail.FamilyWICId
        m_SerialNumber = _FoodInstrumentDetail.AdditionalInfo
        m_ActivityDate = _FoodInstrumentDetail.OccurrenceDate
        m_ActivityDescription = _FoodInstrumentDetail.ActivityDescription
        m_ParticipantName = _FoodInstrumentDetail.IndividualName
        ' StaffName is taken from the row's WICStaffNameModified field, as it stands.
        m_StaffName = _FoodInstrumentDetail.WICStaffNameModified
        ' VendorName and VendorWicId are copied as they are, so they stay Nothing or empty
        ' whenever the row has no vendor.
        m_VendorName = _FoodInstrumentDetail.VendorName
        m_VendorWicId = _FoodInstrumentDetail.VendorWicId
    End Sub

    ''' <summary>
    ''' None of these properties has a setter. Their values change only through Initialize, which
    ''' raises no PropertyChanged, so a bound view does not see a second fill.
    ''' </summary>
    Public ReadOnly Property FamilyID() As String
        Get
            Return m_FamilyID
        End Get
    End Property

    Public ReadOnly Property SerialNumber() As String
        Get
            Return m_SerialNumber
        End Get
    End Property

    Public ReadOnly Property ActivityDate() As Date
        Get
            Return m_ActivityDate
        End Get
    End Property

    Public ReadOnly Property ActivityDescription() As String
        Get
            Return m_ActivityDescription
        End Get
    End Property

    Public ReadOnly Property ParticipantName() As String
        Get
            Return m_ParticipantName
        End Get
    End Property

    Public ReadOnly Property StaffName() As String
        Get
            Return m_StaffName
        End Get
    End Property

    Public ReadOnly Property VendorName() As String
        Get
            Return m_VendorName
        End Get
    End Property

    Public ReadOnly Property VendorWicId() As String
        Get
            Return m_VendorWicId
        End Get
    End Property

End Class
