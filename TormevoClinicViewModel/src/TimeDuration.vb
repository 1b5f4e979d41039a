' Models a span between a start instant and an end instant, and caches Duration as end minus
' start. Whichever bound is set recomputes the cached value. Both setters raise change
' notifications for all three properties, because either bound changes Duration. The parameterless
' RaisePropertyChanged announces every property found by reflection, then walks into nested values
' whose type derives directly from this class.
Imports Tormevo.Model

Public Class TimeDuration
    Implements ITimeDuration, System.ComponentModel.INotifyPropertyChanged

#Region "Constructors"

    ''' <summary>
    ''' Leaves the bounds at DateTime.MinValue and DateTime.MaxValue, so Duration starts as the
    ''' widest span those bounds allow.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal passedStartTime As DateTime, ByVal passedEndTime As DateTime)

        Try
            Me.StartTime = passedStartTime
            Me.EndTime = passedEndTime
        Catch ex As Exception
            Throw New ArgumentException("TimeDuration construction parameters must contain valid DateTime values", ex)
        End Try
    End Sub

    ''' <summary>
    ''' For example, a 10:00 start with a 90-minute span gives an 11:30 end and a 1:30 Duration. An
    ''' end beyond DateTime's range makes Add throw, which surfaces as ArgumentException.
    ''' </summary>
    Public Sub New(ByVal passedStartTime As DateTime, ByVal passedDuration As TimeSpan)
        Try
            Me.StartTime = passedStartTime
            Me.EndTime = Me.StartTime.Add(passedDuration)
        Catch ex As Exception
            Throw New ArgumentException("TimeDuration construction parameters must contain valid DateTime and TimeSpan values", ex)
        End Try
    End Sub
#End Region

#Region "Property Variables"

    Protected m_StartTime As DateTime = DateTime.MinValue
    Protected m_EndTime As DateTime = DateTime.MaxValue
    ''' <summary>
    ''' Declared after the two bounds, so its initializer reads their initial values. An end before
    ''' the start gives a negative span.
    ''' </summary>
    Protected m_Duration As TimeSpan = m_EndTime - m_StartTime

#End Region


#Region "Public Properties"
    Public Property StartTime() As DateTime Implements ITimeDuration.StartTime
        Get
            Return Me.m_StartTime
        End Get
        Set(ByVal value As DateTime)
            m_StartTime = value

            m_Duration = m_EndTime - m_StartTime

            RaisePropertyChanged("StartTime", "Duration", "EndTime")
        End Set
    End Property

    Public Property EndTime() As DateTime Implements ITimeDuration.EndTime
        Get
            Return Me.m_EndTime
        End Get
        Set(ByVal value As DateTime)
            m_EndTime = value
            m_Duration = m_EndTime - m_StartTime

            RaisePropertyChanged("StartTime", "EndTime", "Duration")
        End Set
    End Property

    Public ReadOnly Property Duration() As System.TimeSpan Implements ITimeDuration.Duration
        Get
            Return Me.m_Duration
        End Get
    End Property

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Public Sub RaisePropertyChanged()
        For Each prop As System.Reflection.PropertyInfo In Framework.Reflection.FindProperties(Me.GetType)
            OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs(prop.Name))
            ' BaseType must be exactly TimeDuration. A property typed TimeDuration itself has
            ' Object as its base and is not walked into, and neither is a deeper subclass.
            If prop.PropertyType.BaseType Is GetType(TimeDuration) Then
                If TryCast(prop.GetValue(Me, Nothing), TimeDuration) IsNot Nothing Then
                    TryCast(prop.GetValue(Me, Nothing), TimeDuration).RaisePropertyChanged()
                End If
            End If
        Next
    End Sub

    Protected Sub RaisePropertyChanged(ByVal ParamArray PropertyNames As String())
        For Each PropertyName As String In PropertyNames
            OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(PropertyName))
        Next
    End Sub

    Protected Sub OnPropertyChanged(ByVal args As System.ComponentModel.PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, args)
    End Sub
#End Region

End Class
