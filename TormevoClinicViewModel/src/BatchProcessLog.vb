' Wraps a model batch process log record for binding, passing each read and write of its fields
' straight through to one held model record. The record is set at construction and nothing
' replaces it afterwards. It is either newly created or supplied by the caller. The setters store
' values without raising change notifications here. The read-only members expose values supplied
' by the model, adding only trimming and display formatting.
Imports Tormevo.Model

Public Class BatchProcessLog
    Inherits ViewModelBase

    ''' <summary>
    ''' Backing record for every property; all getters and setters read or write through this field,
    ''' so it must be set before any member is used.
    ''' </summary>
    Private m_BatchProcessLog As Tormevo.Model.BatchProcessLog

    ''' <summary>
    ''' Starts from a newly created model record, so callers can fill in its fields through the
    ''' setters.
    ''' </summary>
    Public Sub New()
        m_BatchProcessLog = New Tormevo.Model.BatchProcessLog
    End Sub

    ''' <summary>
    ''' Wraps the supplied record rather than creating a new one; every member then reads and writes
    ''' that record's fields.
    ''' </summary>
    Public Sub New(ByVal batchProcessLog As Tormevo.Model.BatchProcessLog)
        m_BatchProcessLog = batchProcessLog
    End Sub

    Public Property BatchProcessID() As Integer
        Get
            Return m_BatchProcessLog.BatchProcessID
        End Get
        Set(ByVal value As Integer)
            m_BatchProcessLog.BatchProcessID = value
        End Set
    End Property

    Public Property IsSuccessful() As Nullable(Of Boolean)
        Get
            Return m_BatchProcessLog.IsSuccessful
        End Get
        Set(ByVal value As Nullable(Of Boolean))
            m_BatchProcessLog.IsSuccessful = value
        End Set
    End Property

    Public Property ProcessStartDateTime() As Date
        Get
            Return m_BatchProcessLog.ProcessStartDateTime
        End Get
        Set(ByVal value As Date)
            m_BatchProcessLog.ProcessStartDateTime = value
        End Set
    End Property

    Public Property ProcessEndDateTime() As Nullable(Of Date)
        Get
            Return m_BatchProcessLog.ProcessEndDateTime
        End Get
        Set(ByVal value As Nullable(Of Date))
            m_BatchProcessLog.ProcessEndDateTime = value
        End Set
    End Property

    Public Property BatchFileName() As String
        Get
            Return m_BatchProcessLog.BatchFileName
        End Get
        Set(ByVal value As String)
            m_BatchProcessLog.BatchFileName = value
        End Set
    End Property

    Public Property CountOfRecordsInFile() As Nullable(Of Integer)
        Get
            Return m_BatchProcessLog.CountOfRecordsInFile
        End Get
        Set(ByVal value As Nullable(Of Integer))
            m_BatchProcessLog.CountOfRecordsInFile = value
        End Set
    End Property

    Public Property BatchProcessErrorID() As Nullable(Of Integer)
        Get
            Return m_BatchProcessLog.BatchProcessErrorID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            m_BatchProcessLog.BatchProcessErrorID = value
        End Set
    End Property

    Public Property InnerExceptionText() As String
        Get
            Return m_BatchProcessLog.InnerExceptionText
        End Get
        Set(ByVal value As String)
            m_BatchProcessLog.InnerExceptionText = value
        End Set
    End Property

    ''' <summary>
    ''' Comes straight from the model and has no setter, so it can change only through the model's
    ''' own values.
    ''' </summary>
    Public ReadOnly Property Duration() As Nullable(Of TimeSpan)
        Get
            Return m_BatchProcessLog.Duration
        End Get
    End Property

    Public ReadOnly Property DurationDisplay() As String
        Get
            ' Formatting is left to the model's shared FormatTimespan helper, which receives the
            ' nullable duration as is, so a Nothing duration is dealt with there rather than here.
            Return Tormevo.Model.BatchProcessLog.FormatTimespan(m_BatchProcessLog.Duration)
        End Get
    End Property

    Public ReadOnly Property BatchProcessErrorName() As String
        Get
            ' Bindings get an empty string instead of Nothing, and padding is trimmed otherwise,
            ' e.g. "Timeout   " becomes "Timeout".
            If (Not (m_BatchProcessLog.BatchProcessErrorName Is Nothing)) Then
                Return m_BatchProcessLog.BatchProcessErrorName.Trim
            Else
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' No setter is offered here for this or ExecutedOnSchedule, so both are read-only through this
    ''' wrapper.
    ''' </summary>
    Public ReadOnly Property BatchProcessName() As String
        Get
            Return m_BatchProcessLog.BatchProcessName
        End Get
    End Property

    Public ReadOnly Property ExecutedOnSchedule() As Boolean
        Get
            Return m_BatchProcessLog.ExecutedOnSchedule
        End Get
    End Property

End Class
