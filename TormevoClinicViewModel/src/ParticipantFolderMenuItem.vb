' Declares a MenuItem subclass that adds no members of its own.
Imports System.Windows.Controls

Public Class ParticipantFolderMenuItem
	Inherits MenuItem
End Class
