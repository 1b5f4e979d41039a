' Checks that a value parses as a date within a configurable range. It returns a message when the
' date falls outside the range and Nothing otherwise. Bounds are kept as strings and parsed on
' every call, so an empty or unparseable bound falls back to the built-in limits. The subclass for
' a woman's date of birth recomputes both bounds from Model.TormevoDateTime before each check and
' then reuses the base comparison.
Imports System.Globalization

Public Class DateValidatorAttribute
    Inherits ValidatorAttribute

#Region " Class Members "

    ''' <summary>
    ''' Bound texts are parsed with DateTime.TryParse under the current culture at validation time,
    ''' not when they are set.
    ''' </summary>
    Private m_MinDate As String
    Private m_MaxDate As String
    ''' <summary>
    ''' When a custom message is empty, a message naming the property and the bound is built
    ''' instead.
    ''' </summary>
    Private m_ErrorTextForMininum As String
    Private m_ErrorTextForMaximum As String

#End Region

#Region " Constructors "

    Public Sub New()
    End Sub

    Public Sub New(ByVal maxDate As String)
        m_MaxDate = maxDate
    End Sub

    Public Sub New(ByVal minDate As String,
                   ByVal maxDate As String)

        m_MinDate = minDate
        m_MaxDate = maxDate
    End Sub

#End Region

#Region " Public Properties "

    Public Property Minimum() As String
        Get
            Return m_MinDate
        End Get
        Set(ByVal value As String)
            m_MinDate = value
        End Set
    End Property

    Public Property Maximum() As String
        Get
            Return m_MaxDate
        End Get
        Set(ByVal value As String)
            m_MaxDate = value
        End Set
    End Property

    Public Property ErrorTextForMininum() As String
        Get
            Return m_ErrorTextForMininum
        End Get
        Set(ByVal value As String)
            m_ErrorTextForMininum = value
        End Set
    End Property

    Public Property ErrorTextForMaximum() As String
        Get
            Return m_ErrorTextForMaximum
        End Get
        Set(ByVal value As String)
            m_ErrorTextForMaximum = value
        End Set
    End Property

    Public Overrides Function Validate(ByVal name As String, ByVal value As Object) As String
        If (value Is Nothing) Then
            Return Nothing
        End If

        Dim minValue As DateTime
        If String.IsNullOrEmpty(m_MinDate) OrElse Not DateTime.TryParse(m_MinDate, minValue) Then
            minValue = New Date(1753, 1, 1) 'mininum valid date for SQL Server
        End If

        Dim maxValue As DateTime
        If String.IsNullOrEmpty(m_MaxDate) OrElse Not DateTime.TryParse(m_MaxDate, maxValue) Then
            maxValue = New Date(9999, 12, 31) 'maxinum valid date for SQL Server
        End If

        Dim val As DateTime
        ' A value whose text does not parse as a date falls through to Nothing, so it passes this
        ' check.
        If DateTime.TryParse(value.ToString(), val) Then
            ' The comparison includes the time of day, and a value equal to a bound passes. A
            ' value one day before the parsed minimum compares negative and gets the minimum
            ' message, while the minimum itself compares zero.
            If (DateTime.Compare(val, minValue) < 0) Then
                If String.IsNullOrEmpty(m_ErrorTextForMininum) Then
                    Return String.Format(CultureInfo.CurrentUICulture, "{0} must be later than {1}.", name, minValue.ToShortDateString())
                Else
                    Return m_ErrorTextForMininum
                End If

            ElseIf (DateTime.Compare(val, maxValue) > 0) Then
                If String.IsNullOrEmpty(m_ErrorTextForMaximum) Then
                    Return String.Format(CultureInfo.CurrentUICulture, "{0} must not be later than {1}.", name, maxValue.ToShortDateString())
                Else
                    Return m_ErrorTextForMaximum
                End If
            End If
        End If

        Return Nothing
    End Function

#End Region


End Class


Public Class WomanDOBValidatorAttribute
    Inherits DateValidatorAttribute

    Dim m_DOB As Date

    Public Sub New()
    End Sub

#Region " Public Properties "
    ''' <summary>
    ''' Minimum and Maximum are overwritten on every call with the dates 55 and 10 years before
    ''' Model.TormevoDateTime, so values set elsewhere are ignored. The short-date text drops the
    ''' time part and is parsed back by the base class in the same culture.
    ''' </summary>
    Public Overrides Function Validate(name As String, value As Object) As String

        MyBase.Minimum = Model.TormevoDateTime.AddYears(-55).ToShortDateString()
        MyBase.Maximum = Model.TormevoDateTime.AddYears(-10).ToShortDateString()

        Return MyBase.Validate(name, value)
    End Function

#End Region

End Class
