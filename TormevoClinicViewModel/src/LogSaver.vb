Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.ServiceModel
Imports Tormevo.Framework
Imports Tormevo.Logging
Imports Tormevo.Logging.Logs
Imports Tormevo.Model

''' <summary>
''' Sends logs to the logging service. When the service fails, it falls back to the Windows event
''' log and then to an isolated storage file. Service failures are swallowed so log processing can
''' go on. Only a failure of the isolated storage write throws.
''' </summary>
Public Class LogSaver
    Inherits DataServiceBase
    Implements ILogSaver

    ''' <summary>
    ''' One client is shared by all instances. It is created by the first constructor call and
    ''' replaced when it is found faulted.
    ''' </summary>
    Private Shared m_Svc As LogSaverService.LogSaverClient
    ' These variable used to keep sending too many errors to the event log
    Private Shared faultCounter As Integer = 0
    Private Shared faultStaring As DateTime
    Private Shared lastException As System.Exception
    ''' <summary>
    ''' Only stack traces are compared, and only with the previous exception log, so consecutive
    ''' repeats are dropped. In VB a Nothing string equals an empty one, so two exceptions that were
    ''' never thrown count as the same.
    ''' </summary>
    Private Function SameException(ByVal ex As Exception) As Boolean
        ' Test to make sure we don't flush all event logs.
        If lastException IsNot Nothing Then
            If ex.StackTrace = lastException.StackTrace Then
                Return True
            End If
        End If
        lastException = ex
        Return False
    End Function
    Public Sub Save(ByVal Log As ILogBase) Implements Tormevo.Logging.ILogSaver.Save
        Dim excLog As ExceptionLog = TryCast(Log, ExceptionLog)
        ' This is critical. If the service throws an exception we never finish the log processing
        ' which blocks the applications log functions and serious performance issues develop.
        Dim info As String
        Try
            If m_Svc.State = CommunicationState.Faulted Then CreateClient()
            excLog = TryCast(Log, ExceptionLog)
            If excLog IsNot Nothing Then
                ' Test to make sure we don't flush all exceptionLog logs.
                If SameException(excLog.Exception) Then Return
                ' If note not set then log as much as we can. 
                ' We need to observe size constraints of the data base.
                If String.IsNullOrEmpty(excLog.Exception.StackTrace) Then
                    ' Without a stack trace, the exception type name is used instead.
                    info = String.Format("Computer: {0}, From: {1}", Environment.MachineName, excLog.Exception.GetType().ToString())
                Else
                    info = String.Format("Computer: {0}, From: {1}", Environment.MachineName, excLog.Exception.StackTrace)
                End If
                ' Notes the caller already set are kept. Generated notes are cut to 250 characters
                ' to fit the database column.
                If String.IsNullOrEmpty(excLog.Notes) Then
                    If info.Length > 250 Then info = info.Substring(0, 250)
                    excLog.Notes = info
                End If
                ' Save off the log.
                m_Svc.Save(excLog)
            Else
                m_Svc.Save(Log)
            End If
        Catch ex As Exception
            ' Send as much information as possible to the event logger
            Try
                info = String.Format("Computer: {0}, Log Exception Type: {1}", Environment.MachineName, ex.GetType().ToString())
                Dim s As String = excLog.Exception.StackTrace
                ' The trace is cut to 5000 characters for the event log entry and the retry.
                If s IsNot Nothing AndAlso s.Length > 5000 Then s = s.Substring(0, 5000)
                If excLog IsNot Nothing Then
                    Try
                        Framework.WindowsEventLog.WriteErrorEntry(info & "::" & s)
                    Catch
                    End Try
                    ' Title and notes are cut to 100 and 250 characters. The exception is replaced
                    ' by one carrying only the trimmed trace, so the retry sends a bounded
                    ' payload. The retry is made once, and its failure is ignored.
                    excLog.Title = info
                    excLog.Notes = excLog.Exception.Message
                    If excLog.Notes.Length > 250 Then excLog.Notes = excLog.Notes.Substring(0, 250)
                    If excLog.Title.Length > 100 Then excLog.Title = excLog.Title.Substring(0, 100)
                    excLog.Exception = New Exception(s)
                    ' We are no recursing. Try to send information about the log error
                    Try
                        m_Svc.Save(excLog)
                    Catch
                    End Try
                End If
            Catch
            End Try
            'I nervous we could keep sending too many errors to the event log
            If faultCounter = 0 Then
                faultStaring = DateTime.Now
            End If
            faultCounter += 1
            ' The event log gets an entry only on the 1st, 10th, 20th and 30th fault. faultCounter
            ' is never reset, so after 30 faults nothing more is written. For example, 25 faults
            ' give three entries.
            If faultCounter = 1 Or faultCounter = 10 Or faultCounter = 20 Or faultCounter = 30 Then
                ' So long as there are only a few errors we track them in the event log
                Try
                    Framework.WindowsEventLog.WriteErrorEntry(ex.ToString())
                Catch ex2 As Exception
                    ' If we get here the whole environmnet is corrupt. Try last ditch effort
                    ' to log that occured.
                    Try
                        Dim store As System.IO.IsolatedStorage.IsolatedStorageFile = FileStorage.GetIsolatedStorageFile()
                        ' FileMode.Create overwrites, so Error.trc holds only the latest failure.
                        Using writer As New StreamWriter(New IsolatedStorageFileStream("Error.trc", FileMode.Create, store))
                            writer.WriteLine("Reason for Event Log failure: " & ex2.Message)
                            writer.WriteLine("Reason for Log service failure:" & ex.Message)
                            writer.Write("Orignal log error: ")
                            If TypeOf Log Is TormevoUnhandledException Then
                                Dim uLog As TormevoUnhandledException = TryCast(Log, TormevoUnhandledException)
                                writer.WriteLine(uLog.ExceptionMessage & vbCrLf & uLog.Exception.StackTrace)
                            Else
                                writer.WriteLine(Log.Title)
                            End If
                        End Using
                    Catch ex3 As Exception
                        ' Even this failed. Check sum or corruption of the isolated storage file.
                        Throw New Exception("Failed to Log Error into Isolated Storage File")
                    End Try
                End Try
            End If
        End Try
    End Sub
    Public Sub New()
        ' Get a reference to the Log Saver service.
        If m_Svc Is Nothing OrElse m_Svc.State = CommunicationState.Faulted Then
            CreateClient()
        End If
    End Sub
    Private Sub CreateClient()
        If m_Svc IsNot Nothing Then
            m_Svc.Abort()
        End If
        m_Svc = New LogSaverService.LogSaverClient()
        If m_Svc IsNot Nothing Then
            ' An endpoint's behaviors allow one behavior of each type, so the default
            ' ClientCredentials must be removed before the replacement is added.
            Dim creds As ServiceModel.Description.ClientCredentials = m_Svc.ChannelFactory.Endpoint.Behaviors.Find(Of ServiceModel.Description.ClientCredentials)
            m_Svc.ChannelFactory.Endpoint.Behaviors.Remove(creds)
            m_Svc.ChannelFactory.Endpoint.Behaviors.Add(GetClientCredentials(False))
        End If
    End Sub

End Class
