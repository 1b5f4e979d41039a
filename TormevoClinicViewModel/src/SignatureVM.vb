''' <summary>
''' Popup that captures a signature on the signature pad. SaveButtonPressed is raised once the
''' signature is taken; screens that take a signature as part of their own work derive from it.
''' Save takes what the pad left (the signature's LocalFilePath); where no pad is attached, the
''' signature is the signer's name written into a signature image kept on this PC. Either way the
''' capture is stamped with its time and the signed-in user, and the popup closes.
''' </summary>
Public Class SignatureVM
    Inherits ViewModelBase

    Public Event SaveButtonPressed()
    ''' <summary>
    ''' The signature pad's answer to a request; its handler type is the callback a
    ''' SignaturePadRequestEventArgs carries.
    ''' </summary>
    Public Event SignaturePadResponse(ByVal sender As Object, ByVal e As SignaturePadResponseEventArgs)

    Public Sub New()
        Me.New(New Model.Signature, New MessageBoxVM)
    End Sub

    Public Sub New(ByVal Signature As Model.Signature, ByVal MessageBoxVM As MessageBoxVM)
        m_Signature = Signature
        Me.MessageBoxVM = MessageBoxVM
    End Sub

    Private m_Signature As Model.Signature
    ''' <summary>
    ''' The signature being captured.
    ''' </summary>
    Public ReadOnly Property Signature As Model.Signature
        Get
            Return m_Signature
        End Get
    End Property

    Private m_PopupTitle As String
    Public Property PopupTitle As String
        Get
            Return m_PopupTitle
        End Get
        Set(value As String)
            m_PopupTitle = value
            RaisePropertyChanged("PopupTitle")
        End Set
    End Property

    Private m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Private m_SignerName As String
    ''' <summary>The name of who signs, written as the signature where no signature pad is attached.</summary>
    Public Property SignerName As String
        Get
            Return m_SignerName
        End Get
        Set(value As String)
            m_SignerName = value
            RaisePropertyChanged("SignerName")
        End Set
    End Property

    ''' <summary>Takes the signature from the signature pad.</summary>
    Public ReadOnly Property SaveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave, Function(param) Not PageIsReadOnly)
        End Get
    End Property

    ''' <summary>Takes the signature where no signature pad is attached (the signer's name).</summary>
    Public ReadOnly Property SaveWithoutSignaturePadCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSaveFake, Function(param) Not PageIsReadOnly AndAlso Not String.IsNullOrWhiteSpace(m_SignerName))
        End Get
    End Property

    ''' <summary>Closes the popup without a signature.</summary>
    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(Sub(param) ShowPopup = False)
        End Get
    End Property

    Protected Overridable Sub OnSave(ByVal Param As Object)
        StampCapture()
        ShowPopup = False
        RaiseEvent SaveButtonPressed()
    End Sub

    ''' <summary>
    ''' Save used where no signature pad is attached.
    ''' </summary>
    Protected Overridable Sub OnSaveFake(ByVal Param As Object)
        If String.IsNullOrEmpty(m_Signature.LocalFilePath) AndAlso Not String.IsNullOrWhiteSpace(m_SignerName) Then
            Dim path As String = "Signature_" & Guid.NewGuid().ToString("N") & ".png"
            Framework.FileStorage.SaveToStoredFile(path, RenderSignature(m_SignerName.Trim()))
            m_Signature.LocalFilePath = path
        End If
        StampCapture()
        ShowPopup = False
        RaiseEvent SaveButtonPressed()
    End Sub

    Private Sub StampCapture()
        m_Signature.DateTimeCaptured = Model.TormevoDateTime.Now
        If Model.AppUser.LoggedInUser IsNot Nothing Then m_Signature.CapturedByAppUserID = Model.AppUser.LoggedInUser.ID
        RaisePropertyChanged("Signature")
    End Sub

    ''' <summary>The name written on a white signature strip, as a PNG image.</summary>
    Private Shared Function RenderSignature(Name As String) As Byte()
        Dim visual As New DrawingVisual()
        Using context As DrawingContext = visual.RenderOpen()
            context.DrawRectangle(Brushes.White, Nothing, New Rect(0, 0, 400, 100))
            context.DrawText(New FormattedText(Name, Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, New Typeface("Segoe Script"), 28, Brushes.Black, 1.0), New Point(12, 30))
        End Using
        Dim bitmap As New RenderTargetBitmap(400, 100, 96, 96, PixelFormats.Pbgra32)
        bitmap.Render(visual)
        Dim encoder As New PngBitmapEncoder()
        encoder.Frames.Add(BitmapFrame.Create(bitmap))
        Using stream As New IO.MemoryStream()
            encoder.Save(stream)
            Return stream.ToArray()
        End Using
    End Function
End Class
