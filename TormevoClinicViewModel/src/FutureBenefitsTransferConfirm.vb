''' <summary>
''' Supplies the title, message and transfer-button visibility for a popup shown when a participant
''' transfer is attempted while future benefits are still available. The EBT flag is fixed at
''' construction, and PopupTitle and MessageText each pick the EBT or paper string-table entry from
''' it. MessageText turns literal "\n" sequences in the stored text into real line breaks.
''' ShowTransfer is the inverse of the flag, so the transfer option appears only in the paper case.
''' </summary>
Public Class FutureBenefitsTransferConfirm
    Inherits PopupBase
    Private m_IsEBTTransfer As Boolean

    Public Sub New(IsEBTTransfer As Boolean)
        m_IsEBTTransfer = IsEBTTransfer
    End Sub
    Public ReadOnly Property PopupTitle As String
        Get
            If m_IsEBTTransfer Then
                Return StringTable.ParticipantTransfer.PromptMessages.TransferConfirmationForAvailableEBTFutureBenefitsTitle
            Else
                Return StringTable.ParticipantTransfer.PromptMessages.TransferConfirmationForAvailablePaperFutureBenefitsTitle
            End If
        End Get
    End Property

    Public ReadOnly Property IsEBTTransfer As Boolean
        Get
            Return m_IsEBTTransfer
        End Get

    End Property
    Public ReadOnly Property MessageText As String
        Get
            If IsEBTTransfer Then
                Return StringTable.ParticipantTransfer.PromptMessages.TransferIsNotAllowedForEBTStatesWhenFutureBenefitsAreNotVoided.Replace("\n", Environment.NewLine)
            Else
                Return StringTable.ParticipantTransfer.PromptMessages.TransferIsNotAllowedForPaperStatesWhenFutureBenefitsAreNotVoided.Replace("\n", Environment.NewLine)
            End If
        End Get
    End Property

    Public ReadOnly Property ShowTransfer As Boolean
        Get
            Return Not IsEBTTransfer
        End Get
    End Property
End Class
