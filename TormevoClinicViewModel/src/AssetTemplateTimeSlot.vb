' Wraps a stored asset-template time slot for editing in a view, mapping the model's TimeSpan
' fields, where zero ticks means unset, to nullable values a view can bind. A choice from the
' shared list of time values goes through SelectedStartTime or SelectedEndTime into StartTime or
' EndTime, which write the model, set PageIsDirty and raise change notices for the display
' strings. AreTimeSlotsValid then checks that both times are set and that start precedes end.
Imports Tormevo.Framework
Imports Tormevo.Model

Public Class AssetTemplateTimeSlot
    Inherits ViewModelBase

#Region "Private Data Members"
    ''' <summary>
    ''' Every property reads and writes this instance directly, so edits land on the stored record,
    ''' which DBTimeSlot and AssetTemplateTimeSlotModel return as the same object.
    ''' </summary>
    Private m_AssetTemplateTimeSlot As Tormevo.Model.AssetTemplateTimeSlot

    ''' <summary>
    ''' Holds the chosen list entry apart from the model; it stays Nothing until a stored nonzero
    ''' time is matched or the view sets it.
    ''' </summary>
    Private m_SelectedStartTime As Nullable(Of TimeSpan)
    Private m_SelectedEndTime As Nullable(Of TimeSpan)

#End Region

#Region "Events"
    Public Event CanUserAddRowsStatusChanged(ByVal ChangedValue As Boolean)
    Public Event TimeSlotPropertyChanged(ByVal TimeSlot As AssetTemplateTimeSlot)

#End Region

#Region "Constructors"
    Public Sub New()
        m_AssetTemplateTimeSlot = New Tormevo.Model.AssetTemplateTimeSlot()
    End Sub

    Public Sub New(ByVal _AssetTemplateTimeSlot As Tormevo.Model.AssetTemplateTimeSlot)
        m_AssetTemplateTimeSlot = _AssetTemplateTimeSlot

        ' Zero ticks means no stored time, so no selection is looked up. SingleOrDefault yields
        ' Nothing when no entry matches.
        If m_AssetTemplateTimeSlot.StartTime.Ticks > 0 Then
            m_SelectedStartTime = TimeValues.Where(Function(_TV) _TV.Value = m_AssetTemplateTimeSlot.StartTime).SingleOrDefault()
        End If
        If m_AssetTemplateTimeSlot.EndTime.Ticks > 0 Then
            m_SelectedEndTime = TimeValues.Where(Function(_TV) _TV.Value = m_AssetTemplateTimeSlot.EndTime).SingleOrDefault()
        End If
        
        ' Loading counts as unchanged; the fields above are assigned directly, so the setters'
        ' dirty marking never runs here.
        PageIsDirty = False
    End Sub

#End Region


#Region "Public Properties"

    Public Property AssetTemplateTimeSlotModel As Tormevo.Model.AssetTemplateTimeSlot
        Get
            Return m_AssetTemplateTimeSlot
        End Get
        Set(value As Tormevo.Model.AssetTemplateTimeSlot)
            m_AssetTemplateTimeSlot = value
        End Set
    End Property

    ''' <summary>The time slot record itself, as stored.</summary>
    Public ReadOnly Property DBTimeSlot As Tormevo.Model.AssetTemplateTimeSlot
        Get
            Return m_AssetTemplateTimeSlot
        End Get
    End Property

    Public Property AssetTemplateID As Integer
        Get
            Return m_AssetTemplateTimeSlot.AssetTemplateID
        End Get
        Set(value As Integer)
            m_AssetTemplateTimeSlot.AssetTemplateID = value
        End Set
    End Property


    Public Shared ReadOnly Property TimeValues As List(Of Nullable(Of TimeSpan))
        Get
            Return CommonUtility.DefaultTimeValues
        End Get
    End Property


    Public ReadOnly Property StartTimeString As String
        Get
            ' The tick check also turns a negative span into an empty string, while 09:30 gives
            ' its StringValue text.
            If StartTime.HasValue AndAlso StartTime.Value.Ticks > 0 Then
                Return StartTime.Value.StringValue()
            End If
            Return String.Empty
        End Get
    End Property


    Public ReadOnly Property EndTimeString As String
        Get
            If EndTime.HasValue AndAlso EndTime.Value.Ticks > 0 Then
                Return EndTime.Value.StringValue()
            End If
            Return String.Empty
        End Get
    End Property


    Public Property SelectedStartTime As Nullable(Of TimeSpan)
        Get
            Return m_SelectedStartTime
        End Get
        Set(value As Nullable(Of TimeSpan))
            ' Routing through StartTime stores the value in the model and raises StartTimeString
            ' as well.
            m_SelectedStartTime = value
            Me.StartTime = value
            RaisePropertyChanged("SelectedStartTime")
        End Set
    End Property

    Public Property SelectedEndTime As Nullable(Of TimeSpan)
        Get
            Return m_SelectedEndTime
        End Get
        Set(value As Nullable(Of TimeSpan))
            m_SelectedEndTime = value
            Me.EndTime = value
            RaisePropertyChanged("SelectedEndTime")
        End Set
    End Property


    Public Property StartTime As Nullable(Of TimeSpan)
        Get
            If m_AssetTemplateTimeSlot.StartTime.Ticks = 0 Then Return Nothing
            Return New Nullable(Of TimeSpan)(m_AssetTemplateTimeSlot.StartTime)

        End Get
        Set(value As Nullable(Of TimeSpan))
            ' The model is written only when the value is cleared or differs. Nothing or a
            ' non-positive span is stored as zero, which the getter reads back as Nothing; for
            ' example, choosing 00:00 makes StartTime Nothing. Dirty marking and the notice happen
            ' even when nothing changed.
            If Not value.HasValue OrElse m_AssetTemplateTimeSlot.StartTime <> value.Value Then
                If value.HasValue AndAlso value.Value.Ticks > 0 Then
                    m_AssetTemplateTimeSlot.StartTime = value.Value
                Else
                    m_AssetTemplateTimeSlot.StartTime = New TimeSpan()
                End If
            End If
            PageIsDirty = True
            RaisePropertyChanged("StartTimeString")
        End Set
    End Property

    Public Property EndTime As Nullable(Of TimeSpan)
        Get
            If m_AssetTemplateTimeSlot.EndTime.Ticks = 0 Then Return Nothing
            Return New Nullable(Of TimeSpan)(m_AssetTemplateTimeSlot.EndTime)

        End Get
        Set(value As Nullable(Of TimeSpan))
            If Not value.HasValue OrElse m_AssetTemplateTimeSlot.EndTime <> value.Value Then
                If value.HasValue AndAlso value.Value.Ticks > 0 Then
                    m_AssetTemplateTimeSlot.EndTime = value.Value
                Else
                    m_AssetTemplateTimeSlot.EndTime = New TimeSpan()
                End If
            End If
            PageIsDirty = True
            RaisePropertyChanged("EndTimeString")
        End Set
    End Property


    Public Property DayOfWeek As Nullable(Of Integer)
        Get
            Return m_AssetTemplateTimeSlot.DayOfWeek
        End Get
        Set(value As Nullable(Of Integer))
            m_AssetTemplateTimeSlot.DayOfWeek = value
        End Set
    End Property

#End Region

#Region "Private Methods "

    Private Function ValidateStartTime() As Boolean
        ' A lifted comparison with a Nothing side gives Nothing, which GetValueOrDefault turns
        ' into False, so this passes. For start 10:00 and end 09:00 it returns False.
        Return Not (Me.StartTime >= Me.EndTime).GetValueOrDefault()
    End Function

    Private Function ValidateEndTime() As Boolean
        ' Mirrors the start check from the end's side; equal times fail both checks.
        Return Not (Me.EndTime <= Me.StartTime).GetValueOrDefault()
    End Function

#End Region

#Region "Public Functions"

    Public Function AreTimeSlotsValid() As Boolean
        ' Both times are required first, since the lifted comparisons alone would pass a missing
        ' time.
        Dim bIsVaild As Boolean = (Me.StartTime.HasValue AndAlso Me.EndTime.HasValue)
        If bIsVaild Then bIsVaild = ValidateStartTime()
        If bIsVaild Then bIsVaild = ValidateEndTime()
        Return bIsVaild
    End Function

    Public Sub ShowStartTimeValidationError()
        ' Raises notices for the selection and its display string so bound controls read them
        ' again.
        RaisePropertyChanged("SelectedStartTime", "StartTimeString")
    End Sub
    Public Sub ShowEndTimeValidationError()
        RaisePropertyChanged("SelectedEndTime", "EndTimeString")
    End Sub

#End Region

End Class
