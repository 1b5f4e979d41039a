''' <summary>
''' The participant folder: the shell of the participant services screens for the current family.
''' </summary>
Public Class ParticipantFolderShell
    Inherits ViewModelBase

    ''' <summary>
    ''' The participant folder last opened; the Shell shows it. Nothing before the first one opens.
    ''' </summary>
    Public Shared Property Current As ParticipantFolderShell

    Public Sub New()
        Current = Me
    End Sub
End Class
