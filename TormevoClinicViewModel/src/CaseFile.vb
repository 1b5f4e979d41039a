''' <summary>
''' The case file screen: the case, its investigations, sanctions and fair hearings. The screens
''' it leads to come back to a fresh one built from the case file read again by ID. Close opens the
''' CaseFileClose popup, whose final assessment and comments close the case file.
''' </summary>
Public Class CaseFile
    Inherits ViewModelBase

    Private m_CaseFile As Tormevo.Model.CaseFile
    Private m_CaseFileClose As CaseFileClose

    Public Sub New(CaseFile As Tormevo.Model.CaseFile)
        m_CaseFile = CaseFile
    End Sub

    Public ReadOnly Property CaseFileNumber As Integer
        Get
            Return m_CaseFile.CaseFileNumber
        End Get
    End Property

    Public ReadOnly Property DateClosed As Date?
        Get
            Return m_CaseFile.DateClosed
        End Get
    End Property

    ''' <summary>The close case file popup, once Close has opened it.</summary>
    Public Property CaseFileClose As CaseFileClose
        Get
            Return m_CaseFileClose
        End Get
        Set(value As CaseFileClose)
            m_CaseFileClose = value
            RaisePropertyChanged("CaseFileClose")
        End Set
    End Property

    ''' <summary>Opens the close popup of a case file not closed yet.</summary>
    Public ReadOnly Property CloseCaseFileCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCloseCaseFile, Function() Not m_CaseFile.DateClosed.HasValue)
        End Get
    End Property

    Private Sub OnCloseCaseFile(param As Object)
        CaseFileClose = New CaseFileClose With {.ShowPopup = True}
        AddHandler CaseFileClose.SaveButtonPressed, AddressOf OnCaseFileClosed
    End Sub

    Private Sub OnCaseFileClosed()
        m_CaseFile = m_CaseFile.Close(CaseFileClose.CaseFileFinalAssessment.ID, CaseFileClose.Comments)
        RaisePropertyChanged("DateClosed")
        PostStatusMessage(String.Format(StringTable.CaseFile.InformationalMessages.CloseSuccess, m_CaseFile.CaseFileNumber))
    End Sub

End Class
