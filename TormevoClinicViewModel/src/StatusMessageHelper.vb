#Region " StatusMessageHelper "

''' <summary>
''' Provides a global service to send messages.
''' </summary>
Public NotInheritable Class StatusMessageHelper

    ''' <summary>
    ''' Posts a message
    ''' </summary>
    ''' <param name="Message"></param>
    Public Shared Sub Post(ByVal Message As String)

        ' The one-argument form always posts as Informational.
        Post(Message, Events.StatusMessageTypeEnum.Informational)

    End Sub


    ''' <summary>
    ''' Posts a message
    ''' </summary>
    ''' <param name="Message"></param>
    Public Shared Sub Post(ByVal Message As String, ByVal StatusMessageType As Events.StatusMessageTypeEnum)

        ' The message goes to whichever view model is current. When there is none, it is
        ' silently dropped.
        Dim viewModel = NavigationManager.CurrentViewModel()
        If Not viewModel Is Nothing Then
            viewModel.PostStatusMessage(Message, StatusMessageType)
        End If

    End Sub

End Class

#End Region '  StatusMessageHelper
