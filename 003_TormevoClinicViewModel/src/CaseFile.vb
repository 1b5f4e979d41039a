''' <summary>
''' The case file screen: the case, its investigations, sanctions and fair hearings. The screens
''' it leads to come back to a fresh one built from the case file read again by ID.
''' </summary>
Public Class CaseFile
    Inherits ViewModelBase

    Private m_CaseFile As Tormevo.Model.CaseFile

    Public Sub New(CaseFile As Tormevo.Model.CaseFile)
        m_CaseFile = CaseFile
    End Sub

End Class
