' Turns exceptions into an error view model and publishes it for display. Both constructors first
' reset the current page's validation and dirty flags. They then flatten each exception,
' unbundling AggregateException inner exceptions, into one text block per exception with
' FormatExceptionString. The shared DisplayException overloads choose the message, either given or
' found by ClassifyUnhandledException, attach the log IDs and publish UnhandledExceptionEvent.
' HandleApplicationExceptions handles dispatcher unhandled exceptions: it marks each one handled,
' logs it by type and routes it to DisplayException.
Imports System.Collections.Generic
Imports System.Text
Imports System.ServiceModel
Imports System.Net
Imports Tormevo.Framework
Imports Tormevo.Logging
Imports System.Data

Public Class ErrorVM
    Inherits ViewModelBase

    Private m_ErrorMessage As String
    Private m_ErrorID As String
    Private m_ExceptionDetails As List(Of String)

    Public Property ErrorMessage() As String
        Get
            Return m_ErrorMessage
        End Get
        Set(ByVal value As String)
            m_ErrorMessage = value
            RaisePropertyChanged("ErrorMessage")
        End Set
    End Property

    Public Property ErrorID() As String
        Get
            Return m_ErrorID
        End Get
        Set(ByVal value As String)
            m_ErrorID = value
            RaisePropertyChanged("ErrorID")
        End Set
    End Property

    Public ReadOnly Property ExceptionDetails() As List(Of String)
        Get
            Return m_ExceptionDetails
        End Get
    End Property

    ''' <summary>
    ''' Unlike the list constructor, this one does not publish PageLoading False.
    ''' </summary>
    Public Sub New(ByVal Ex As Exception)
        ClearPreviousPageFlags()
        Dim ExceptionList As New List(Of Exception)
        ExceptionList.Add(Ex)
        LoadExceptionDetails(ExceptionList)
    End Sub

    Public Sub New(ByVal ExceptionList As List(Of Exception))
        ClearPreviousPageFlags()
        'On error, cursor icon stays in 'hour glass' state, so the page loading indicator is turned off.
        EventService.GetEvent(Of Events.PageLoading).Publish(False)

        LoadExceptionDetails(ExceptionList)
    End Sub

    ''' <summary>
    ''' Produces one string per exception. An AggregateException gives one string per direct inner
    ''' exception; an inner AggregateException is formatted whole, not unbundled again.
    ''' </summary>
    Private Sub LoadExceptionDetails(ByVal ExceptionList As List(Of Exception))
        m_ExceptionDetails = New List(Of String)

        For Each ex As Exception In ExceptionList
            If TypeOf ex Is AggregateException Then
                'We need to unbundle the aggregateexception 
                Dim tempEx As AggregateException = CType(ex, AggregateException)
                For Each iEx As Exception In tempEx.InnerExceptions
                    m_ExceptionDetails.Add(FormatExceptionString(iEx))
                Next
            Else
                m_ExceptionDetails.Add(FormatExceptionString(ex))
            End If
        Next

    End Sub

#Region " Catching Unhandled Exceptions "
    ''' <summary>
    ''' Walks the InnerException chain recursively until a known type matches.
    ''' EndpointNotFoundException and MessageSecurityException derive from CommunicationException,
    ''' so they are tested before it. For example, an exception wrapping a SqlException falls to
    ''' Else and recurses to DatabaseNotAvailable. When the chain ends in Nothing, the general
    ''' message is formatted with the support email, or with "(unknown)" if reading the
    ''' configuration throws.
    ''' </summary>
    Public Shared Function ClassifyUnhandledException(ByRef ex As Exception) As String
        If ex Is Nothing Then
            Try
                Return String.Format(StringTable.GeneralExceptionMessage, Model.SystemConfiguration.Current.TechnicalSupportEmail)
            Catch
                Return String.Format(StringTable.GeneralExceptionMessage, "(unknown)")
            End Try
        ElseIf TypeOf ex Is SqlClient.SqlException Then
            Return StringTable.UnhandledExceptions.DatabaseNotAvailable
        ElseIf TypeOf ex Is System.ServiceModel.EndpointNotFoundException Then
            Return StringTable.UnhandledExceptions.DataServiceNotAvailable
        ElseIf TypeOf ex Is System.ServiceModel.Security.MessageSecurityException Then
            Return StringTable.UnhandledExceptions.DataServiceCredentialInvalid
        ElseIf TypeOf ex Is System.ServiceModel.CommunicationException Then
            Return StringTable.UnhandledExceptions.DataServiceCommunicationFaulted
        ElseIf TypeOf ex Is System.ServiceModel.FaultException Then
            Return StringTable.UnhandledExceptions.DataServiceException
        Else
            Return ClassifyUnhandledException(ex.InnerException)
        End If
    End Function

    ''' <summary>
    ''' A blank msg is replaced by the classified message. A blank logID leaves ErrorID unset.
    ''' </summary>
    Public Shared Sub DisplayException(ByVal msg As String, ByVal logID As String, ByVal ex As Exception)
        'Accepts a message to display, along with a log guid.
        Dim ctx As New ErrorVM(ex)
        ctx.ErrorMessage = If(String.IsNullOrEmpty(msg), ClassifyUnhandledException(ex), msg)
        If Not String.IsNullOrEmpty(logID) Then ctx.ErrorID = "Error ID: " & logID
        EventService.GetEvent(Of Events.UnhandledExceptionEvent).Publish(ctx)
    End Sub

    Public Shared Sub DisplayException(ByVal Message As String, _
                                       ByVal GUIDS As List(Of String), _
                                       ByVal ExceptionList As List(Of Exception))
        ' With exactly one ID, only the first exception is shown through the single-exception
        ' overload. Zero IDs fall through, leave Guid empty and skip ErrorID.
        If GUIDS.Count = 1 Then
            DisplayException(Message, GUIDS(0), ExceptionList(0))
            Return
        End If
        Dim ctx As New ErrorVM(ExceptionList)
        ctx.ErrorMessage = If(String.IsNullOrEmpty(Message), String.Format(StringTable.GeneralExceptionMessage, TormeVo.Model.SystemConfiguration.Current.TechnicalSupportEmail), Message)
        Dim Guid As String = String.Empty
        ' IDs "a" and "b" build "a, b, "; the Mid call then drops the last two characters, giving
        ' "a, b".
        For i As Integer = 0 To GUIDS.Count - 1
            Guid += GUIDS(i) + ", "
        Next

        If Not String.IsNullOrEmpty(Guid) Then
            Guid = Mid(Guid, 1, Guid.Length - 2)
            ctx.ErrorID = "Error IDs: " & Guid
        End If

        EventService.GetEvent(Of Events.UnhandledExceptionEvent).Publish(ctx)
    End Sub

    ''' <summary>
    ''' Writes one section per exception level, numbered from 1 down the InnerException chain. When
    ''' Ex is a FaultException(Of ExceptionDetail), the test below is on Ex rather than Parent, so
    ''' it holds on every pass. The service detail chain is then appended after each level, and
    ''' Level keeps counting across both kinds of section.
    ''' </summary>
    Public Shared Function FormatExceptionString(ByVal Ex As Exception) As String

        Dim Sb As New System.Text.StringBuilder(2000)
        Dim Parent As Exception = Ex
        Dim Level As Integer = 1
        Dim IsServiceFault As Boolean = False
        Dim IsWebException As Boolean = False

        While Not Parent Is Nothing
            ' IsServiceFault comes only from the outermost exception, and IsWebException only from
            ' its immediate inner exception.
            If Level = 1 Then
                IsServiceFault = TypeOf Parent Is ServiceModel.CommunicationException
            ElseIf IsServiceFault AndAlso Level = 2 Then
                IsWebException = TypeOf Parent Is WebException
            End If
            Sb.Append(String.Format("EXCEPTION LEVEL #{0}:", Level))
            Sb.AppendLine(Parent.Message)
            Sb.Append("STACK TRACE: ")
            Sb.AppendLine(Parent.StackTrace)
            Sb.AppendLine("------------------------------------------------------------------------------------------------")
            Parent = Parent.InnerException
            Level += 1

            'allows all inner exception details whenever it is a FaultException (for unanticipated failures inside the Services)
            If TypeOf Ex Is ServiceModel.FaultException(Of ServiceModel.ExceptionDetail) Then
                Dim fault As ServiceModel.FaultException(Of ServiceModel.ExceptionDetail) = CType(Ex, ServiceModel.FaultException(Of ServiceModel.ExceptionDetail))
                Dim Detail As ServiceModel.ExceptionDetail = fault.Detail
                While Not Detail Is Nothing
                    Sb.AppendLine("------------------------------------------------------------------------------------------------")
                    Sb.AppendLine("---------                             SERVICE FAULT                                    ---------")
                    Sb.AppendLine("------------------------------------------------------------------------------------------------")
                    Sb.Append(String.Format("Service Fault Detail #{0}:", Level))
                    Sb.AppendLine(Detail.Message)
                    Sb.Append("STACK TRACE: ")
                    Sb.AppendLine(Detail.StackTrace)
                    Sb.AppendLine("------------------------------------------------------------------------------------------------")
                    Detail = Detail.InnerException
                    Level += 1
                End While
            End If
        End While
        ' Clear discards all collected trace text, so a CommunicationException directly wrapping a
        ' WebException yields only the connectivity notice.
        If IsWebException Then
            Sb.Clear()
            Sb.AppendLine("------------------------------------------------------------------------------------------------------------------------------------------------")
            Sb.AppendLine("-------------------                          Unexpected Connectivity/Communication Problem                                 ---------------------")
            Sb.AppendLine("------------------------------------------------------------------------------------------------------------------------------------------------")
            Sb.AppendLine("                                                                                                                                                ")
            Sb.AppendLine("                                                                                                                                                ")
            Sb.AppendLine("There has been an unexpected network connectivity issue or service is down. Please contact your network administrator")
            Sb.AppendLine("                                                                                                                                              ")
            Sb.AppendLine("------------------------------------------------------------------------------------------------------------------------------------------------")
        End If


        Return Sb.ToString()
    End Function

#End Region
#Region " Catching Previous Page Flags "
    ''' <summary>
    ''' Each reset has its own empty Try, so a failing setter does not stop the others. Nothing
    ''' happens when no view model is current.
    ''' </summary>
    Private Sub ClearPreviousPageFlags()
        Dim currentVM As ViewModelBase = NavigationManager.CurrentViewModel
        If currentVM Is Nothing = False Then
            Try
                currentVM.ClearAllValidationErrors()
            Catch
            End Try
            Try
                currentVM.ShowValidationErrorSummaryPopup = False
            Catch
            End Try
            Try
                currentVM.PageIsDirty = False
            Catch
            End Try
        End If
    End Sub
#End Region

#Region "Catching Application causing Unhandled Exceptions"
    'Various exepctions when thrown causes the Application itself to display the MsgBox
    'Catching them here so that they are handled gracefully and not thrown as MsgBox
    Public Shared Sub HandleApplicationExceptions(ByVal sender As System.Object, ByVal e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs)
        ' Set first so WPF treats the exception as handled and skips its default processing,
        ' whichever branch below runs.
        e.Handled = True

        If TypeOf e.Exception Is System.ServiceModel.EndpointNotFoundException Then
            Dim Sig As String = Logging.Logs.TormevoConnectionException.Log(e.Exception, NavModules.NoModule)
            ErrorVM.DisplayException(Nothing, Sig, e.Exception)
        ElseIf TypeOf e.Exception Is WebException AndAlso e.Exception.Message.Contains("502") Then
            Dim Sig As String = Logging.Logs.TormevoConnectionException.Log(e.Exception, NavModules.NoModule)
            ErrorVM.DisplayException(StringTable.GeneralExceptionExternalSystemDown, Sig, e.Exception)
        ElseIf TypeOf e.Exception Is System.Data.Entity.Core.EntityException Then
            Dim db As Exception = e.Exception.InnerException
            If TypeOf db Is SqlClient.SqlException Then
                Dim sqlEx As SqlClient.SqlException = CType(db, SqlClient.SqlException)
                If sqlEx.ErrorCode = -2146232060 Then
                    Dim Sig As String = Logging.Logs.TormevoConnectionException.Log(e.Exception, NavModules.NoModule)
                    ErrorVM.DisplayException(Nothing, Sig, e.Exception)
                End If
            End If
        Else
            ' If logging or display throws, the new exception is shown with the fixed ID string
            ' "00000000" in place of a log signature.
            Try
                Dim Sig As String = Tormevo.Logging.Logs.TormevoUnhandledException.Log(e.Exception, NavModules.NoModule)
                ErrorVM.DisplayException(Nothing, Sig, e.Exception)
            Catch ex As Exception
                ErrorVM.DisplayException(Nothing, "00000000", ex)
            End Try
        End If
    End Sub

#End Region
End Class
