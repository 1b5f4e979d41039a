' Checks that the length of a value's text lies between Minimum and Maximum inclusive, and null
' passes.
Imports System.Globalization

Public NotInheritable Class RequiredLengthAttribute
    Inherits ValidatorAttribute

#Region " Class Members "

    Private _Minimum As Integer
    ''' <summary>
    ''' Both bounds default to zero, so unless Maximum is set, any non-empty value fails.
    ''' </summary>
    Private _Maximum As Integer

#End Region

#Region " Constructors "

    Public Sub New()
    End Sub

#End Region

#Region " Properties "

    Public Property Minimum() As Integer
        Get
            Return _Minimum
        End Get
        Set(ByVal value As Integer)
            _Minimum = value
        End Set
    End Property

    Public Property Maximum() As Integer
        Get
            Return _Maximum
        End Get
        Set(ByVal value As Integer)
            _Maximum = value
        End Set
    End Property

    Public Overrides Function Validate(ByVal name As String, ByVal value As Object) As String
        If (value Is Nothing) Then
            Return Nothing
        End If

        ' The length is taken without trimming, so spaces count. With Minimum 2 and Maximum 5,
        ' "abcdef" (length 6) fails.
        Dim val As Integer = value.ToString().Length
        If (val < Minimum OrElse val > Maximum) Then
            Return String.Format(CultureInfo.CurrentCulture, "Length of {0} must be between {1} and {2}.", name, Minimum, Maximum)
        End If

        Return Nothing
    End Function


#End Region

End Class
