' Wraps a delegate pair as a WPF ICommand and routes any exception thrown by the action or its
' predicate through CommunicationExceptionAlert. That shared function unwraps AggregateException
' and TargetInvocationException recursively. For communication and timeout failures it shows a
' message box, logs the error and reports the exception as handled, and the callers rethrow
' anything it did not handle. WPF re-queries whether the command is enabled through
' CommandManager; this class never raises that notice itself.
Imports System
Imports System.Windows
Imports System.Windows.Input

Partial Public Class RelayCommand
    Implements ICommand

#Region "Constructors"

    Public Sub New(Execute As Action(Of Object))
        Me.New(Execute, Nothing)
    End Sub

    ''' <summary>
    ''' Execute is required, but CanExecute may be Nothing, which leaves the command always enabled.
    ''' </summary>
    Public Sub New(Execute As Action(Of Object), CanExecute As Predicate(Of Object))
        If Execute Is Nothing Then Throw New ArgumentNullException("Execute")
        m_Execute = Execute : m_CanExecute = CanExecute
    End Sub

#End Region

    <System.Diagnostics.DebuggerStepThrough()>
    Public Overloads Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        ' With no predicate, b starts True and the predicate is never called.
        Dim b As Boolean = (m_CanExecute Is Nothing)
        If Not b Then
            Try
                b = m_CanExecute(parameter)
            Catch ex As Exception
                ' A failing predicate disables the command, and the exception escapes only if the
                ' alert did not handle it.
                b = False
                If Not CommunicationExceptionAlert(ex) Then
                    Throw
                End If
            End Try
        End If
        Return b
    End Function

    ''' <summary>
    ''' Handlers attach to CommandManager.RequerySuggested, so WPF decides when to re-query, and the
    ''' empty RaiseEvent means raising this event directly does nothing.
    ''' </summary>
    Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
        AddHandler(value As EventHandler)
            AddHandler CommandManager.RequerySuggested, value
        End AddHandler
        RemoveHandler(value As EventHandler)
            RemoveHandler CommandManager.RequerySuggested, value
        End RemoveHandler
        RaiseEvent(sender As Object, e As EventArgs)
        End RaiseEvent
    End Event

    Public Sub Execute(parameter As Object) Implements ICommand.Execute
        Try
            m_Execute(parameter)
        Catch ex As Exception
            ' Handled communication failures are swallowed here, and anything else is rethrown
            ' with its original stack trace.
            If Not CommunicationExceptionAlert(ex) Then
                Throw
            End If
        End Try
    End Sub


    Public Shared Function CommunicationExceptionAlert(ex As Exception) As Boolean
        Dim itHandledIt As Boolean = False

        ' Matching compares the exact runtime type, so a subclass of a listed exception falls to
        ' Case Else and is reported as not handled.
        Select Case ex.GetType

            Case GetType(Global.System.AggregateException)
                Dim ae As AggregateException = ex
                If ae.InnerException IsNot Nothing Then
                    itHandledIt = CommunicationExceptionAlert(ae.InnerException)
                ElseIf ae.InnerExceptions IsNot Nothing AndAlso ae.InnerExceptions.Count > 0 Then
                    ' Each inner exception is alerted in order, and the loop stops at the first
                    ' one that is not handled.
                    For Each exx As Global.System.Exception In ae.InnerExceptions
                        If Not CommunicationExceptionAlert(exx) Then
                            itHandledIt = False
                            Exit For
                        End If
                    Next
                    itHandledIt = True
                Else
                    itHandledIt = False
                End If

            Case GetType(System.Reflection.TargetInvocationException)
                ' A reflection-invoked delegate wraps the real error, so only its inner exception
                ' is judged, and one without an inner exception counts as not handled.
                If ex.InnerException IsNot Nothing Then
                    itHandledIt = CommunicationExceptionAlert(ex.InnerException)
                Else
                    itHandledIt = False
                End If

            Case GetType(ServiceModel.CommunicationException)
                Dim message As String = "The connection to the internet has been disrupted." & vbCrLf &
                    vbCrLf &
                    "Processing will continue on the server and will complete." &
                    " To see the final results, that is the success or failure of the operation, return at a later time."
                System.Windows.Forms.MessageBox.Show(message, "Data Service Timeout or Internet connection disruption")
                Logging.Logs.TormevoConnectionException.Log(ex, Logging.NavModules.None)
                itHandledIt = True

            Case GetType(TimeoutException)
                Dim message As String = "The timeout period for the web request has been reached." & vbCrLf &
                    vbCrLf &
                    "Processing will continue on the server and will complete." &
                    " To see the final results, that is the success or failure of the operation, return at a later time."
                System.Windows.Forms.MessageBox.Show(message, "Data Service Timeout or Internet connection disruption")
                Logging.Logs.TormevoConnectionException.Log(ex, Logging.NavModules.None)
                itHandledIt = True

            Case Else
                itHandledIt = False

        End Select
        Return itHandledIt
    End Function


End Class
