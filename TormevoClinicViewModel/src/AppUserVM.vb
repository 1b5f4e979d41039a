Imports System.ComponentModel
Imports Tormevo.Model
Imports Tormevo.Framework

Public Class LogViewer
    Inherits ViewModelBase

#Region "Constructor"

    ''' <summary>
    ''' Starts with a one-month window that ends today. Each setter runs Validate. When the from
    ''' date is set, the to date still holds its default (the earliest DateTime), so an error is
    ''' added for a moment. Setting the to date then runs Validate again, which calls
    ''' ClearAllValidationErrors first and finds the range valid. So the view opens with no error
    ''' showing.
    ''' </summary>
    Public Sub New()
        CreatedOnFromDate = Today.AddMonths(-1)
        CreatedOnToDate = Today()
        HelpLink = Help.Event_Logs
    End Sub

#End Region

#Region "Properties"

    Private m_SelectedLog As LogSearchResult
    ''' <summary>
    ''' Setting this property always raises the change and reloads the detail, even when the same
    ''' item is set again. Setting Nothing leaves LogDetails as it was, because ShowDetail does
    ''' nothing in that case.
    ''' </summary>
    Public Property SelectedLog() As LogSearchResult
        Get
            Return m_SelectedLog
        End Get
        Set(ByVal value As LogSearchResult)
            m_SelectedLog = value
            RaisePropertyChanged("SelectedLog")
            ShowDetail()
        End Set
    End Property
    Private m_CreatedOnFromDate As System.DateTime
    ''' <summary>
    ''' Only a real change runs Validate. Validate also raises the change for the other date, so
    ''' both fields show or drop the shared error together.
    ''' </summary>
    Public Property CreatedOnFromDate() As System.DateTime
        Get
            Return m_CreatedOnFromDate
        End Get
        Set(ByVal value As System.DateTime)
            If m_CreatedOnFromDate <> value Then
                m_CreatedOnFromDate = value
                Validate("CreatedOnFromDate")
            End If
        End Set
    End Property

    Private m_CreatedOnToDate As System.DateTime
    Public Property CreatedOnToDate() As System.DateTime
        Get
            Return m_CreatedOnToDate
        End Get
        Set(ByVal value As System.DateTime)
            If m_CreatedOnToDate <> value Then
                m_CreatedOnToDate = value
                Validate("CreatedOnToDate")
            End If
        End Set
    End Property

    Private m_LogSearchResults As Framework.ThreadSafeObservableCollection(Of LogSearchResult)
    ''' <summary>
    ''' Each search replaces the whole collection rather than refilling it. The change notice from
    ''' this setter is what makes the view show the new results.
    ''' </summary>
    Public Property LogSearchResults() As Framework.ThreadSafeObservableCollection(Of LogSearchResult)

        Get
            Return m_LogSearchResults
        End Get
        Set(ByVal value As Framework.ThreadSafeObservableCollection(Of LogSearchResult))
            m_LogSearchResults = value
            RaisePropertyChanged("LogSearchResults")
        End Set
    End Property

    Private m_SearchID As String
    Public Property SearchID() As String
        Get
            Return m_SearchID
        End Get
        Set(ByVal value As String)
            m_SearchID = value
            RaisePropertyChanged("SearchID")
        End Set
    End Property


#End Region

#Region "Commands"
    ''' <summary>
    ''' A new RelayCommand is built every time this property is read. The search can run only while
    ''' SecurityManager grants the event log search feature.
    ''' </summary>
    Public ReadOnly Property SearchCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSearch, Function(param) SecurityManager.HasAccess(SecurityFeature.EventLogsSearchView))
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' Publishes a navigate-back event with no payload. The command parameter is ignored.
    ''' </summary>
    Private Sub OnCancel(ByVal NavigateTo As Object)
        Clinic.ViewModel.EventAggregatorService.EventService.GetEvent(Of Clinic.ViewModel.Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

#End Region

    ''' <summary>
    ''' Marks the page as loading, then passes OnThreadedSearch and the command parameter, paired as
    ''' an action and its argument, to StartAsynchronousTasks. OnThreadedSearch clears the loading
    ''' flag when it is done.
    ''' </summary>
    Public Sub OnSearch(ByVal Param As Object)
        IsPageLoading = True
        StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedSearch, Param))
    End Sub

    Private Sub OnThreadedSearch(ByVal Obj As Object)
        ' The search uses SearchID and the two dates as they are when this line runs. The results
        ' are wrapped in a new thread-safe collection and assigned through the property, so the
        ' view is notified before loading ends.
        LogSearchResults = New Framework.ThreadSafeObservableCollection(Of Model.LogSearchResult)(LogSearchResult.LogResearchSearch(SearchID, CreatedOnFromDate, CreatedOnToDate))
        IsPageLoading = False
    End Sub

    ''' <summary>
    ''' Fetches the full log for the selected row by its ID. It rebuilds the stored object from
    ''' SerializedContent with a BinaryFormatter limited by LogSerializationBinder, then shows it
    ''' through LogDisplay. A log with no serialized content leaves LogDetails unchanged.
    ''' </summary>
    Private Sub ShowDetail()
        If SelectedLog IsNot Nothing Then
            Dim log As Model.Log = LogSearchResult.GetResearchLog(SelectedLog.ID)
            Dim fmt As Runtime.Serialization.Formatters.Binary.BinaryFormatter = New Runtime.Serialization.Formatters.Binary.BinaryFormatter
            ' The binder decides which types the formatter may create from the bytes. A refused
            ' type raises a SerializationException, which the catch below handles.
            fmt.Binder = New LogSerializationBinder()
            If Not log.SerializedContent Is Nothing Then
                Dim ms As System.IO.MemoryStream = New System.IO.MemoryStream(log.SerializedContent.ToArray)
                ' This fallback object means there is still a LogBase to display if deserializing
                ' fails.
                Dim NewLogBaseExItem As Logging.LogBase = New Logging.Logs.TormevoUnhandledException()
                Try
                    NewLogBaseExItem = CType(fmt.Deserialize(ms), Logging.LogBase)
                Catch ex As Exception
                    log.Notes = "The System is Not able deserialize the original Exception Message."
                    NewLogBaseExItem.Notes = log.Notes
                    log.Title = "Unexpected Error"
                Finally
                    ' This runs on success and on failure alike. Once content exists, the pane
                    ' shows either the restored log or the fallback carrying the note.
                    LogDetails = New LogDisplay(NewLogBaseExItem)
                End Try
            End If
        End If
    End Sub

#Region "Properties"


    Private m_LogDetails As LogDisplay
    Public Property LogDetails() As LogDisplay
        Get
            Return m_LogDetails
        End Get
        Set(ByVal value As LogDisplay)
            m_LogDetails = value
            RaisePropertyChanged("LogDetails")
        End Set
    End Property

#End Region

#Region "DateValidation"

    ''' <summary>
    ''' Calls ClearAllValidationErrors, then flags both date fields with the same message if the
    ''' from date is later than the to date. Example: from 10 March to 1 March puts an error on both
    ''' fields. Moving the to date to 12 March clears both, because each run starts from a clean
    ''' slate. The change for the other date is raised before the change for the named one, so the
    ''' view re-reads the errors on both.
    ''' </summary>
    Private Sub Validate(ByVal propertyName As String)
        ClearAllValidationErrors()
        Select Case propertyName
            Case "CreatedOnFromDate"
                If CreatedOnFromDate > CreatedOnToDate Then
                    AddValidationError(propertyName, StringTable.ValidationErrorMessages.DateRanges.FromDateCannotLaterThanToDate, MessageType.Erratum)
                    AddValidationError("CreatedOnToDate", StringTable.ValidationErrorMessages.DateRanges.FromDateCannotLaterThanToDate, MessageType.Erratum)
                End If
                RaisePropertyChanged("CreatedOnToDate")
            Case "CreatedOnToDate"
                If CreatedOnFromDate > CreatedOnToDate Then
                    AddValidationError(propertyName, StringTable.ValidationErrorMessages.DateRanges.FromDateCannotLaterThanToDate, MessageType.Erratum)
                    AddValidationError("CreatedOnFromDate", StringTable.ValidationErrorMessages.DateRanges.FromDateCannotLaterThanToDate, MessageType.Erratum)
                End If
                RaisePropertyChanged("CreatedOnFromDate")
        End Select

        RaisePropertyChanged(propertyName)
    End Sub

#End Region


End Class


''' <summary>
''' Turns any LogBase into name/value rows by reflection over its public properties. Rows whose
''' value is null, or whose text equals the fixed string below, are left out. Exceptions are
''' formatted by FormatException, NavModules by StringValue, and everything else by ToString.
''' </summary>
Public Class LogDisplay


    Public Sub New(ByVal Log As Tormevo.Logging.LogBase)
        LogProperties = New List(Of LogPropertyDisplay)()
        If Log.GetType().GetProperties() IsNot Nothing Then
            For Each myPropInfo As System.Reflection.PropertyInfo In Log.GetType().GetProperties()
                If myPropInfo.GetValue(Log, Nothing) IsNot Nothing AndAlso myPropInfo.GetValue(Log, Nothing).ToString() <> "00000000-0000-0000-0000-000000000000" Then
                    Dim propType As Type = myPropInfo.PropertyType
                    ' This test uses the declared property type. An exception held in a property
                    ' declared as Object therefore falls through to the ToString branch.
                    If propType Is GetType(Exception) OrElse propType.IsSubclassOf(GetType(Exception)) Then
                        Dim item As New LogPropertyDisplay With {.LogPropertyName = myPropInfo.Name}
                        item.LogPropertyValue = FormatException(CType(myPropInfo.GetValue(Log, Nothing), Exception))
                        LogProperties.Add(item)
                    ElseIf propType Is GetType(Logging.NavModules) Then
                        Dim navModule As Logging.NavModules = CType(myPropInfo.GetValue(Log, Nothing), Logging.NavModules)
                        Dim item As New LogPropertyDisplay With {.LogPropertyName = myPropInfo.Name, .LogPropertyValue = navModule.StringValue()}
                        LogProperties.Add(item)
                    Else
                        Dim item As New LogPropertyDisplay With {.LogPropertyName = myPropInfo.Name, .LogPropertyValue = myPropInfo.GetValue(Log, Nothing).ToString}
                        LogProperties.Add(item)
                    End If
                End If
            Next
        Else
            LogProperties.Add(New LogPropertyDisplay() With {.LogPropertyName = "", .LogPropertyValue = Log.Notes})
        End If
    End Sub


    ''' <summary>
    ''' An AggregateException is unwrapped one level. The text ErrorVM.FormatExceptionString gives
    ''' for each inner exception is joined with no separator, so two inner exceptions give their two
    ''' strings back to back. Any other exception is formatted on its own.
    ''' </summary>
    Public Function FormatException(ByVal Exception As Exception) As String
        Dim res As String = String.Empty
        If TypeOf Exception Is AggregateException Then
            Dim Aggregate As AggregateException = CType(Exception, AggregateException)
            For Each ex As Exception In Aggregate.InnerExceptions
                res &= ErrorVM.FormatExceptionString(ex)
            Next
        Else
            res = ErrorVM.FormatExceptionString(Exception)
        End If
        Return res
    End Function


    Public Property LogProperties As List(Of LogPropertyDisplay)
End Class


''' <summary>
''' One row of the detail list: a property name and its display text.
''' </summary>
Public Class LogPropertyDisplay
    Public Property LogPropertyName As String
    Public Property LogPropertyValue As String
End Class


''' <summary>
''' Lets a saved log's content bring back only the types a log holds: the Tormevo.Logging log
''' classes and NavModules, exceptions, and the plain framework types an exception is saved with
''' (its Data dictionary, primitives, strings, dates, arrays of these). Any other type is refused.
''' </summary>
Friend Class LogSerializationBinder
    Inherits Runtime.Serialization.SerializationBinder

    Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
        ' Resolves the recorded type and assembly names without throwing. An unknown type comes
        ' back as Nothing and is refused just like a type IsLogType rejects, so the formatter
        ' raises a SerializationException naming the type.
        Dim logType As Type = Type.GetType(typeName & ", " & assemblyName, False)
        If logType Is Nothing OrElse Not IsLogType(logType) Then
            Throw New Runtime.Serialization.SerializationException("A saved log cannot hold the type " & typeName & ".")
        End If
        Return logType
    End Function

    Private Shared Function IsLogType(ByVal logType As Type) As Boolean
        ' Arrays are judged by their element type, recursively. So String()() passes, but Object()
        ' fails, since Object matches none of the checks below.
        If logType.IsArray Then Return IsLogType(logType.GetElementType())
        Return logType.IsPrimitive OrElse logType Is GetType(String) OrElse logType Is GetType(Decimal) OrElse logType Is GetType(DateTime) _
            OrElse logType Is GetType(TimeSpan) OrElse logType Is GetType(Guid) OrElse logType Is GetType(Logging.NavModules) _
            OrElse GetType(Logging.LogBase).IsAssignableFrom(logType) OrElse GetType(Exception).IsAssignableFrom(logType) _
            OrElse (logType.Assembly Is GetType(Object).Assembly AndAlso logType.FullName.StartsWith("System.Collections.ListDictionaryInternal"))
    End Function
End Class


''' <summary>
''' Presents an AppUser model as read-only values for the view. It adds a flag, worked out by the
''' third constructor, for whether the user already belongs to a clinic.
''' </summary>
Public Class AppUserVM

    Inherits ViewModelBase

    Sub New()
        m_AppUserModel = New Model.AppUser
    End Sub

    Sub New(ByVal AppUser As Model.AppUser)
        m_AppUserModel = AppUser
    End Sub

    ''' <summary>
    ''' The user counts as an existing clinic user if any role-clinic row carries the user's ID, or
    ''' any approval row carries it and is not denied. Example: no role rows and one denied approval
    ''' gives False, and adding one approval that is not denied gives True. A null or empty list
    ''' counts as no match.
    ''' </summary>
    Sub New(ByVal AppUser As Model.AppUser, ByVal AppUserAppRoleClinics As List(Of AppUserAppRoleClinic), ByVal AppUserAppRoleClinicApprovals As List(Of AppUserAppRoleClinicApproval))
        ' Populate Model
        m_AppUserModel = AppUser
        ' Populate View-Specific Properties
        m_IsExistingClinicUser = False
        Dim HasAssignedRoleClinic As Boolean = False
        If AppUserAppRoleClinics IsNot Nothing AndAlso AppUserAppRoleClinics.Count > 0 Then
            HasAssignedRoleClinic = AppUserAppRoleClinics.Where(Function(x) x.AppUserID = AppUser.ID).Any()
        End If
        Dim HasAssignedRoleClinicApproval As Boolean = False
        If AppUserAppRoleClinicApprovals IsNot Nothing AndAlso AppUserAppRoleClinicApprovals.Count > 0 Then
            HasAssignedRoleClinicApproval = AppUserAppRoleClinicApprovals.Where(Function(x) x.AppUserID = AppUser.ID AndAlso Not x.IsDenied).Any()
        End If
        m_IsExistingClinicUser = If(HasAssignedRoleClinicApproval, True, HasAssignedRoleClinic)
    End Sub

#Region " Model "

    Private m_AppUserModel As Model.AppUser
    Public ReadOnly Property AppUserModel() As Model.AppUser
        Get
            Return m_AppUserModel
        End Get
    End Property

    Public ReadOnly Property ID() As Integer
        Get
            Return m_AppUserModel.ID
        End Get
    End Property

    Public ReadOnly Property PersonName() As String
        Get
            ' Joined with one space, so a missing first name leaves a leading space. Both name
            ' parts come from the linked Person when it is loaded, and otherwise from the
            ' AppUser's own fields.
            Return Me.PersonFirstName & " " & Me.PersonLastName
        End Get
    End Property

    Public ReadOnly Property PersonFirstName() As String
        Get
            If m_AppUserModel.Person IsNot Nothing Then
                Return m_AppUserModel.Person.FirstName
            Else
                Return m_AppUserModel.FirstName
            End If
        End Get
    End Property

    Public ReadOnly Property PersonLastName() As String
        Get
            If m_AppUserModel.Person IsNot Nothing Then
                Return m_AppUserModel.Person.LastName
            Else
                Return m_AppUserModel.LastName
            End If
        End Get
    End Property

    Public ReadOnly Property UserName() As String
        Get
            Return m_AppUserModel.UserName
        End Get
    End Property

    Public ReadOnly Property UserType() As String
        Get
            ' Returns an empty string when no configured type matches. SingleOrDefault throws if
            ' two types share the ID.
            Dim ut = (From x As Model.Lookup.AppUserType In Tormevo.Model.Configuration.Current.AppUserTypes Where x.ID = m_AppUserModel.AppUserTypeID).SingleOrDefault
            Return If(ut Is Nothing, String.Empty, ut.Name)
        End Get
    End Property

    Public ReadOnly Property IsActive() As Boolean
        Get
            Return m_AppUserModel.IsActive
        End Get
    End Property

    Public ReadOnly Property IsArchived() As Boolean
        Get
            Return m_AppUserModel.IsArchived
        End Get
    End Property

    Public ReadOnly Property IsAccountLocked() As Boolean
        Get
            Return m_AppUserModel.IsAccountLocked
        End Get
    End Property

    Public ReadOnly Property LastLoginDate() As Nullable(Of Date)
        Get
            Return m_AppUserModel.LastLoginDate
        End Get
    End Property

#End Region

#Region " View-Specific Properties "

    Private m_IsExistingClinicUser As Boolean
    Public Property IsExistingClinicUser() As Boolean
        Get
            Return m_IsExistingClinicUser
        End Get
        Set(ByVal value As Boolean)
            m_IsExistingClinicUser = value
            RaisePropertyChanged("IsExistingClinicUser")
        End Set
    End Property

    ''' <summary>
    ''' Once the getter finds the feature granted and the type ID equal to 2, the field stays True
    ''' for the life of this object. Nothing sets it back to False, and no change is raised.
    ''' </summary>
    Private m_ApproveUserEducationVisible As Boolean = False
    Public ReadOnly Property ApproveUserEducationVisible() As Boolean
        Get
            If SecurityManager.HasAccess(SecurityFeature.ApproveUserEducation) = True _
            AndAlso (m_AppUserModel.AppUserTypeID = 2) Then
                m_ApproveUserEducationVisible = True
            End If
            Return m_ApproveUserEducationVisible
        End Get
    End Property

#End Region


End Class
