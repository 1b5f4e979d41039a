''' <summary>
''' Shows a text (such as a rebate invoice detail file) in Notepad.
''' </summary>
Public NotInheritable Class NotepadDisplay

    ''' <summary>
    ''' Writes the text to a file of that name in the temporary folder and opens it in Notepad.
    ''' Returns Nothing when shown, else the reason it could not be.
    ''' </summary>
    Public Shared Function Display(Content As String, FileName As String) As String
        Try
            Dim _Path = IO.Path.Combine(IO.Path.GetTempPath(), If(String.IsNullOrEmpty(FileName), "Detail.txt", IO.Path.GetFileName(FileName)))
            IO.File.WriteAllText(_Path, Content)
            Diagnostics.Process.Start("notepad.exe", """" & _Path & """")
            Return Nothing
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

End Class
