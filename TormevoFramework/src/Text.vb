Option Strict On
Option Explicit On

Imports System.Text.RegularExpressions

Public NotInheritable Class Text

#Region " Constructors "

    ''' <summary>
    ''' Instantiates a new instance of the Text class.
    ''' </summary>
    Private Sub New()

    End Sub

#End Region

#Region " Public Shared Methods "

    ''' <summary>
    ''' Removes all instances of the specified characters from the target string.
    ''' </summary>
    Public Shared Function RemoveCharacters(ByVal Target As String, ByVal Characters As IList(Of Char)) As String

        Dim _ListOfCharacters(Characters.Count - 1) As Char
        Return ReplaceCharacters(Target, Characters, _ListOfCharacters)

    End Function

    ''' <summary>
    ''' Replaces all instances of the old characters with the new characters. 
    ''' </summary>
    Public Shared Function ReplaceCharacters(ByVal Target As String, _
                                             ByVal OldCharacters As IList(Of Char), _
                                             ByVal NewCharacters As IList(Of Char)) As String

        ' Validate arguments.
        If OldCharacters.Count <> NewCharacters.Count Then Throw New ArgumentException("OldCharacters and NewCharacters must contain the same number of characters.")

        Dim _CleanTarget = Target

        If Not String.IsNullOrEmpty(Target) And OldCharacters.Count > 0 Then

            Dim _OldCharacter As Char = Nothing
            Dim _NewCharacter As Char = Nothing

            For _Index As Integer = 0 To OldCharacters.Count - 1

                _OldCharacter = OldCharacters(_Index)
                _NewCharacter = NewCharacters(_Index)
                If _NewCharacter.Equals(Nothing) Then
                    _CleanTarget = _CleanTarget.Replace(CStr(_OldCharacter), "")
                Else
                    _CleanTarget = _CleanTarget.Replace(_OldCharacter, _NewCharacter)
                End If

            Next

        End If

        Return _CleanTarget

    End Function


    ''' <summary>
    ''' Normalize a string for consistant matching by removing leading/trailing spaces, converting to uppercase, and compressing redundant spaces.
    ''' </summary>
    Public Shared Function Normalize(ByVal input As String) As String

        ' remove leading and trailing spaces
        Dim step1 As String = input.Trim()

        'remove all special characters
        Dim step2 As String = Regex.Replace(step1, "[^A-Za-z0-9 ]+", "")

        'reduce multiple white-space characters to a single space
        Dim step3 As String = Regex.Replace(step2, "\s+", " ").Trim()

        'convert letters to uppercase
        Dim step4 As String = step3.ToUpperInvariant

        Return step4

    End Function

#End Region

End Class
