''' <summary>
''' The participant folder: the shell of the participant services screens for the current family.
''' </summary>
Public Class ParticipantFolderShell
    Inherits ViewModelBase
End Class
