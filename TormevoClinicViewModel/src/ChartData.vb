'Holds the chartdata.
Public Class ChartData

    ''' <summary>
    ''' Raw value; the tooltip getter builds its text from it.
    ''' </summary>
    Private m_DependentValue As Double
    Private m_IndependentValue As String

    'This in the value for the Y axis
    Public Property DependentValue As Double
        Get
            Return m_DependentValue
        End Get
        Set(ByVal value As Double)
            m_DependentValue = value
        End Set
    End Property

    'This is the value for the X axis
    Public Property IndependentValue As String
        Get
            Return m_IndependentValue
        End Get
        Set(ByVal value As String)
            m_IndependentValue = value
        End Set
    End Property

    Private m_DataPointToolTip As String
    Public Property DataPointToolTip() As String
        Get
            ' When no extra text is stored, the tooltip is only the value. For example, a
            ' DependentValue of 12.5 shows "12.5".
            If (String.IsNullOrEmpty(m_DataPointToolTip)) Then
                Return DependentValue.ToString()
            Else

            ' The value, a line break, then the stored text; 12.5 with "Clinic A" gives "12.5" on
            ' one line and "Clinic A" on the next. Double.ToString follows the current culture.
            Return DependentValue.ToString() + String.Concat(Chr(13), Chr(10), m_DataPointToolTip)

            End If
        End Get
        Set(ByVal value As String)
            m_DataPointToolTip = value
        End Set
    End Property


    ''' <summary>
    ''' Writes the fields directly, with no checks, so a null tooltip falls back to showing only the
    ''' value.
    ''' </summary>
    Public Sub New(DependentValue As Double, IndependentValue As String, DataPointTooltip As String)

        Me.m_DependentValue = DependentValue
        Me.m_IndependentValue = IndependentValue
        Me.m_DataPointToolTip = DataPointTooltip

    End Sub

End Class
