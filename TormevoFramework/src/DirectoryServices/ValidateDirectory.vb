' Reports only whether the DirectoryInfo constructor accepts the path string, returning False if
' it throws; it never checks that the directory exists.
Imports System
Imports System.IO

Namespace DirectoryServices

    Public Class ValidateDirectory

 Public Function ValidateUNC(UncPath As String) As Boolean
        Try
            Dim dir As DirectoryInfo = New DirectoryInfo(UncPath)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    End Class

End Namespace
