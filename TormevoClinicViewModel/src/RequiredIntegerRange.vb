' Checks that a value's text is an integer within optional bounds. Each bound applies only after
' its property has been set, and null passes.
Imports System.Globalization

Public NotInheritable Class RequiredIntegerRange
    Inherits ValidatorAttribute

    ''' <summary>
    ''' Unset bounds stay Nothing, and reading Minimum or Maximum before setting it throws because
    ''' the getters read Value.
    ''' </summary>
    Private _min As Integer?
    Private _max As Integer?

    Public Sub New()
    End Sub

    Public Property Minimum() As Integer
        Get
            Return _min.Value
        End Get
        Set(ByVal value As Integer)
            _min = value
        End Set
    End Property

    Public Property Maximum() As Integer
        Get
            Return _max.Value
        End Get
        Set(ByVal value As Integer)
            _max = value
        End Set
    End Property

    Public Overrides Function Validate(ByVal name As String, ByVal value As Object) As String
        If (value Is Nothing) Then
            Return Nothing
        End If

        Dim val As Integer
        If Integer.TryParse(value.ToString(), val) Then

            If (_min.HasValue AndAlso val < _min.Value) OrElse (_max.HasValue AndAlso val > _max.Value) Then
                ' An unset side is shown as the Integer limit. With only Minimum = 1, the value
                ' "0" gives "Qty must be between 1 and 2147483647."
                Return String.Format(CultureInfo.CurrentUICulture, "{0} must be between {1} and {2}.", name, _min.GetValueOrDefault(Integer.MinValue), _max.GetValueOrDefault(Integer.MaxValue))
            End If
        Else
            Return String.Format(CultureInfo.CurrentUICulture, "{0} must be a valid integer", name)
        End If


        Return Nothing
    End Function

End Class
