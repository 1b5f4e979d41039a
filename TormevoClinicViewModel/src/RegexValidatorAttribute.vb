' Validates a value's text against a pattern that is fixed at construction. It returns
' String.Empty when the text passes and a message otherwise.
Imports System.Globalization
Imports System.Text.RegularExpressions

Public NotInheritable Class RegexValidatorAttribute
    Inherits ValidatorAttribute

#Region " Class Members "

    Private _RegularExpression As String
    Private _ErrorText As String

#End Region

#Region " Properties "
    Public Property RegularExpression() As String
        Get
            Return _RegularExpression
        End Get

        Private Set(ByVal value As String)
            _RegularExpression = value
        End Set
    End Property

    Public Property ErrorText() As String
        Get
            Return _ErrorText
        End Get
        Set(ByVal value As String)
            _ErrorText = value
        End Set
    End Property

#End Region

#Region " Constructors "
    Public Sub New(ByVal regExpression As String)
        ' The setter is private, so the pattern can be given only through this constructor.
        Me.RegularExpression = regExpression
    End Sub

#End Region

#Region " Public Methods "

    Public Overrides Function Validate(ByVal name As String, ByVal value As Object) As String
        ' The pattern is compiled on every call without options, so matching is case-sensitive.
        Dim valid As Regex = New Regex(Me.RegularExpression)

        ' Null passes. IsMatch searches anywhere in the text, so pattern \d accepts "ab1" unless
        ' the pattern is anchored with ^ and $.
        If (value Is Nothing) OrElse valid.IsMatch(value.ToString()) Then
            Return String.Empty
        End If

        If String.IsNullOrEmpty(ErrorText) Then
            Return String.Format(CultureInfo.CurrentCulture, "{0} does not match proper input requirements.", name)
        End If

        Return ErrorText
    End Function

#End Region

End Class
