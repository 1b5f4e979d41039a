''' <summary>
''' Holds chart settings for a view: X and Y axis titles, bounds and intervals on the graph, plus a
''' list of series that each carry their own Y settings, a fill color and their data points. Callers
''' build a graph with a constructor, call CreateChartingSeries once per line, then call
''' AddChartingDataPoint on each series. The graph's Y format string, if given, flows into every
''' series created afterwards and from there into each point's tooltip. The shared helpers compute a
''' Y range from one or two decimal lists and pad it onto a DateTime/Decimal graph.
''' </summary>
Public Class ChartingGraphVM(Of XType, YType)
    ''' <summary>
    ''' Colors are handed out by position, so the Nth series created gets the Nth name. There are 16
    ''' entries, so a seventeenth CreateChartingSeries call on one graph indexes past the end and
    ''' throws IndexOutOfRangeException.
    ''' </summary>
    Private m_Colors() As String = {"Red", "Green", "Blue", "Orange", "Yellow", "Violet", "Maroon", "Brown", "Pink", "Gold", "Indigo", "Lime", "Azure", "Chocolate", "Fuchsia", "Gainsboro"}
    ''' <summary>
    ''' Set only by the three-argument constructor; otherwise it is Nothing, and point tooltips then
    ''' fall back to the value's ToString.
    ''' </summary>
    Private m_YFormatString As String

#Region " Classes "

    ''' <summary>
    ''' One plotted series. Its color and format string are fixed at construction, and every point
    ''' it adds reuses both, so all points of a series share one background.
    ''' </summary>
    Public Class ChartingSeries
        Private m_YFormatString As String

#Region " Constructors "

        Public Sub New(ByVal Background As String, ByVal YFormatString As String)
            m_Background = Background
            m_YFormatString = YFormatString
        End Sub
        Public Sub New(ByVal YTitle As String, ByVal Background As String, ByVal YFormatString As String)
            Me.New(Background, YFormatString)

            Me.YTitle = YTitle
        End Sub
        Public Sub New(ByVal YTitle As String, ByVal YMin As YType, ByVal YMax As YType, ByVal YInterval As YType,
                       ByVal Background As String, ByVal YFormatString As String)

            Me.New(Background, YFormatString)

            Me.YTitle = YTitle
            Me.YMin = YMin
            Me.YMax = YMax
            Me.YInterval = YInterval
        End Sub

#End Region

#Region " Public Properties "

        Public Property YTitle As String
            Get
                Return m_YTitle
            End Get
            Set(ByVal value As String)
                m_YTitle = value
            End Set
        End Property
        Public Property YMin As YType
            Get
                Return m_YMin
            End Get
            Set(ByVal value As YType)
                m_YMin = value
            End Set
        End Property
        Public Property YMax As YType
            Get
                Return m_YMax
            End Get
            Set(ByVal value As YType)
                m_YMax = value
            End Set
        End Property
        Public Property YInterval As YType
            Get
                Return m_YInterval
            End Get
            Set(ByVal value As YType)
                m_YInterval = value
            End Set
        End Property
        ''' <summary>
        ''' Always empty at series level; per-point text comes from
        ''' ChartingDataPoint.DataPointToolTip.
        ''' </summary>
        Public ReadOnly Property DataPointToolTip As String
            Get
                Return String.Empty
            End Get
        End Property
        Public ReadOnly Property Background As String
            Get
                Return m_Background
            End Get
        End Property
#End Region

#Region " Private Variables "

        Private m_YTitle As String
        Private m_YMin As YType
        Private m_YMax As YType
        Private m_YInterval As YType
        Private m_Background As String
        Private m_ChartingDataPoints As IList(Of ChartingDataPoint)

#End Region

#Region " Charting Data Point "

        ''' <summary>
        ''' All values are set in the constructor and only getters are exposed, so a point does not
        ''' change after creation.
        ''' </summary>
        Public Class ChartingDataPoint
            Private m_DependentValueFormatString As String

#Region " Constructors "

            Public Sub New(ByVal IndependentValue As XType, ByVal DependentValue As YType, ByVal Background As String,
                           ByVal DataPointToolTip As String, ByVal DependentValueFormatString As String)

                m_IndependentValue = IndependentValue
                m_DependentValue = DependentValue
                m_Background = Background
                m_DataPointToolTip = DataPointToolTip
                m_DependentValueFormatString = DependentValueFormatString

            End Sub

#End Region

#Region " Public Properties "
            Public ReadOnly Property IndependentValue As XType
                Get
                    Return m_IndependentValue
                End Get
            End Property
            Public ReadOnly Property DependentValue As YType
                Get
                    Return m_DependentValue
                End Get
            End Property
            Public ReadOnly Property Background As String
                Get
                    Return m_Background
                End Get
            End Property
            ''' <summary>
            ''' Builds the tooltip as the formatted Y value, a line break, then the caller's text.
            ''' Example: DependentValue 12.5 with format string N2 and text "Visit" gives "12.50"
            ''' with "Visit" on the next line. With no format string the value's ToString is used;
            ''' if the value is Nothing, only the caller's text is returned.
            ''' </summary>
            Public ReadOnly Property DataPointToolTip As String
                Get

                    Dim tmpTooltip As String = Nothing
                    If m_DependentValue IsNot Nothing Then
                        If m_DependentValueFormatString IsNot Nothing Then
                            ' The format string is spliced into a composite placeholder, so "N2"
                            ' becomes "{0:N2}"; it must not contain braces, or String.Format
                            ' throws FormatException.
                            tmpTooltip = String.Format("{0:" + m_DependentValueFormatString + "}", m_DependentValue)
                        Else
                            tmpTooltip = m_DependentValue.ToString
                        End If
                    End If

                    If tmpTooltip IsNot Nothing Then
                        Return tmpTooltip + vbCrLf + m_DataPointToolTip
                    Else
                        Return m_DataPointToolTip
                    End If

                End Get
            End Property

#End Region

#Region " Private Members "

            Private m_IndependentValue As XType
            Private m_DependentValue As YType
            Private m_Background As String
            Private m_DataPointToolTip As String

#End Region

        End Class

#End Region

        ''' <summary>
        ''' Created on first read, so the property never returns Nothing and points can be added
        ''' without setup.
        ''' </summary>
        Public ReadOnly Property ChartingDataPoints As IList(Of ChartingDataPoint)
            Get
                If m_ChartingDataPoints Is Nothing Then
                    m_ChartingDataPoints = New List(Of ChartingDataPoint)
                End If

                Return m_ChartingDataPoints
            End Get
        End Property
        ''' <summary>
        ''' Background and format come from this series, not from the caller.
        ''' </summary>
        Public Sub AddChartingDataPoint(ByVal IndependentValue As XType, ByVal DependentValue As YType, ByVal DataPointToolTip As String)
            ChartingDataPoints.Add(New ChartingDataPoint(IndependentValue, DependentValue, Background, DataPointToolTip, m_YFormatString))
        End Sub

    End Class

#End Region

#Region " Constructors "

    Public Sub New()

    End Sub
    Public Sub New(ByVal XTitle As String, ByVal YTitle As String)
        Me.XTitle = XTitle
        Me.YTitle = YTitle
    End Sub
    ''' <summary>
    ''' The only graph constructor that sets the Y format string; points in series created from
    ''' graphs built any other way show plain ToString values.
    ''' </summary>
    Public Sub New(ByVal XTitle As String, ByVal YTitle As String, ByVal YFormatString As String)
        Me.New(XTitle, YTitle)
        m_YFormatString = YFormatString
    End Sub
    Public Sub New(ByVal XTitle As String, ByVal XMin As XType, ByVal XMax As XType, ByVal XInterval As XType)
        Me.XTitle = XTitle
        Me.XMin = XMin
        Me.XMax = XMax
        Me.XInterval = XInterval
    End Sub
    ''' <summary>
    ''' Y axis only; the X title and bounds keep their default values.
    ''' </summary>
    Public Sub New(ByVal YTitle As String, ByVal YMin As YType, ByVal YMax As YType, ByVal YInterval As YType)
        InitializeYAxis(YTitle, YMin, YMax, YInterval)
    End Sub
    Public Sub New(ByVal XTitle As String, ByVal XMin As XType, ByVal XMax As XType, ByVal XInterval As XType,
                   ByVal YTitle As String, ByVal YMin As YType, ByVal YMax As YType, ByVal YInterval As YType)

        ' Chains to the X-axis constructor first, then fills the Y axis the same way the Y-only
        ' constructor does.
        Me.New(XTitle, XMin, XMax, XInterval)
        InitializeYAxis(YTitle, YMin, YMax, YInterval)

    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Instance helper for both constructors that take Y bounds; it is distinct from the Shared
    ''' InitializeYAxis below, which takes a graph and pads a range.
    ''' </summary>
    Private Sub InitializeYAxis(ByVal YTitle As String, ByVal YMin As YType, ByVal YMax As YType, ByVal YInterval As YType)
        Me.YTitle = YTitle
        Me.YMin = YMin
        Me.YMax = YMax
        Me.YInterval = YInterval
    End Sub

#End Region

#Region " Public Properties "

    Public Property XTitle As String
        Get
            Return m_XTitle
        End Get
        Set(ByVal value As String)
            m_XTitle = value
        End Set
    End Property
    Public Property XMin As XType
        Get
            Return m_XMin
        End Get
        Set(ByVal value As XType)
            m_XMin = value
        End Set
    End Property
    Public Property XMax As XType
        Get
            Return m_XMax
        End Get
        Set(ByVal value As XType)
            m_XMax = value
        End Set
    End Property
    Public Property XInterval As XType
        Get
            Return m_XInterval
        End Get
        Set(ByVal value As XType)
            m_XInterval = value
        End Set
    End Property

    Public Property YTitle As String
        Get
            Return m_YTitle
        End Get
        Set(ByVal value As String)
            m_YTitle = value
        End Set
    End Property
    Public Property YMin As YType
        Get
            Return m_YMin
        End Get
        Set(ByVal value As YType)
            m_YMin = value
        End Set
    End Property
    Public Property YMax As YType
        Get
            Return m_YMax
        End Get
        Set(ByVal value As YType)
            m_YMax = value
        End Set
    End Property
    Public Property YInterval As YType
        Get
            Return m_YInterval
        End Get
        Set(ByVal value As YType)
            m_YInterval = value
        End Set
    End Property

    ''' <summary>
    ''' Lazily created like ChartingDataPoints; its Count doubles as the index into m_Colors.
    ''' </summary>
    Public ReadOnly Property ChartingSeriesCollection As IList(Of ChartingSeries)
        Get
            If m_ChartingSeriesCollection Is Nothing Then
                m_ChartingSeriesCollection = New List(Of ChartingSeries)
            End If

            Return m_ChartingSeriesCollection
        End Get
    End Property

    ''' <summary>
    ''' Picks the color from the current count before adding, so on a fresh graph the first call
    ''' gets Red and the second Green. Each overload passes the graph's Y format string down to the
    ''' series.
    ''' </summary>
    Public Function CreateChartingSeries() As ChartingSeries
        Dim tmpItem As New ChartingSeries(m_Colors(ChartingSeriesCollection.Count), m_YFormatString)
        ChartingSeriesCollection.Add(tmpItem)
        Return tmpItem
    End Function
    Public Function CreateChartingSeries(ByVal YTitle As String) As ChartingSeries
        Dim tmpItem As New ChartingSeries(YTitle, m_Colors(ChartingSeriesCollection.Count), m_YFormatString)
        ChartingSeriesCollection.Add(tmpItem)
        Return tmpItem
    End Function
    ''' <summary>
    ''' The series keeps its own YMin, YMax and YInterval; they are separate from the graph's Y
    ''' properties and are not kept in step with them.
    ''' </summary>
    Public Function CreateChartingSeries(ByVal YTitle As String, ByVal YMin As YType, ByVal YMax As YType, ByVal YInterval As YType) As ChartingSeries
        Dim tmpItem As New ChartingSeries(YTitle, YMin, YMax, YInterval, m_Colors(ChartingSeriesCollection.Count), m_YFormatString)
        ChartingSeriesCollection.Add(tmpItem)
        Return tmpItem
    End Function

#End Region

#Region " Private Variables "

    Private m_ChartingSeriesCollection As IList(Of ChartingSeries)
    Private m_XTitle As String
    Private m_XMin As XType
    Private m_XMax As XType
    Private m_XInterval As XType
    Private m_YTitle As String
    Private m_YMin As YType
    Private m_YMax As YType
    Private m_YInterval As YType

#End Region

#Region " Class Methods "

    ''' <summary>
    ''' List1 is required, and an empty List1 makes Max throw InvalidOperationException. List2 is
    ''' optional and can only raise the result: for List1 {3, 7} and List2 {5, 9} the result is 9.
    ''' </summary>
    Public Shared Function GetMaxValue(ByVal List1 As IList(Of Decimal), ByVal List2 As IList(Of Decimal)) As Decimal
        Dim MaxValue As Decimal = List1.Max
        If List2 IsNot Nothing Then
            Dim MaxValue2 As Decimal = List2.Max
            If MaxValue < MaxValue2 Then
                MaxValue = MaxValue2
            End If
        End If

        Return MaxValue
    End Function
    ''' <summary>
    ''' Mirror of GetMaxValue: for List1 {3, 7} and List2 {5, 1} the result is 1. Nothing for List2
    ''' returns List1's minimum, and an empty list of either throws InvalidOperationException.
    ''' </summary>
    Public Shared Function GetMinValue(ByVal List1 As IList(Of Decimal), ByVal List2 As IList(Of Decimal)) As Decimal
        Dim MinValue As Decimal = List1.Min
        If List2 IsNot Nothing Then
            Dim MinValue2 As Decimal = List2.Min
            If MinValue2 < MinValue Then
                MinValue = MinValue2
            End If
        End If

        Return MinValue
    End Function
    ''' <summary>
    ''' Pads the Y range by 20% outward and sets ten intervals. Example: YMin 50 and YMax 200
    ''' give 40, 240 and interval 20. YMin -50 and YMax -10 give -60, -8 and interval 5.2.
    ''' Bounds and interval keep their fractional part, so small ranges still get ten intervals.
    ''' </summary>
    Public Shared Sub InitializeYAxis(ByVal ChartingGraph As ChartingGraphVM(Of DateTime, Decimal), ByVal YMin As Decimal, ByVal YMax As Decimal)
        ' The multiplier is chosen by sign so each bound moves outward: a positive min shrinks
        ' toward zero, a zero or negative min grows in magnitude, and the max does the reverse. A
        ' bound of exactly zero stays zero, since 0 times either factor is 0.
        Dim ratio_mult As Double = If(YMin > Decimal.Zero, 0.8, 1.2)
        Dim diff_mult As Double = If(YMax > Decimal.Zero, 1.2, 0.8)

        ' Computed once and assigned below, so the interval matches the stored bounds.
        Dim adjustedMin As Decimal = YMin * CDec(ratio_mult)
        Dim adjustedMax As Decimal = YMax * CDec(diff_mult)
        With ChartingGraph
            .YMin = adjustedMin
            .YMax = adjustedMax
            ' If both bounds are zero, the range and the interval are both zero.
            .YInterval = (adjustedMax - adjustedMin) / 10D
        End With

    End Sub

#End Region

End Class
