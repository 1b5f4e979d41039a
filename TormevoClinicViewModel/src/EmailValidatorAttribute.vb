Imports System.Globalization
Imports System.Text.RegularExpressions

Public NotInheritable Class EmailValidatorAttribute
    Inherits ValidatorAttribute

#Region " Class Members "

    Private _ErrorText As String

#End Region

#Region " Constructors "

    Public Sub New()
    End Sub

#End Region

#Region " Properties "
    Public Property ErrorText() As String
        Get
            Return _ErrorText
        End Get
        Set(ByVal value As String)
            _ErrorText = value
        End Set
    End Property

#End Region

#Region " Public Methods "
    Public Overrides Function Validate(ByVal name As String, ByVal value As Object) As String
        If (value Is Nothing) Then
            Return String.Empty
        End If

        ' The local part may be quoted, or unquoted with no leading, trailing or doubled dots. The
        ' domain must begin and end with a letter or digit, followed by a dot and a letter-bounded
        ' ending of at least two characters.
        Dim emailRegex As Regex = New Regex("^(?!\.)(""([^""\r\\]|\\[""\r\\])*""|([-a-z0-9!#$%&'*+/=?^_`{|}~]|(?<!\.)\.)*)(?<!\.)@[a-z0-9][\w\.-]*[a-z0-9]\.[a-z][a-z\.]*[a-z]$", RegexOptions.IgnoreCase)
        Dim val As String = value.ToString().Trim()

        If String.IsNullOrEmpty(val) OrElse emailRegex.IsMatch(val) Then
            Return String.Empty
        End If


        If String.IsNullOrEmpty(ErrorText) Then
            Return String.Format(CultureInfo.CurrentCulture, "{0} does not match proper input requirements.", name)
        End If

        Return ErrorText
    End Function

#End Region

End Class
