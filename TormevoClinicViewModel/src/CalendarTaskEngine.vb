' Builds ready-to-use calendar task contexts. GetTaskContext creates the requested context type
' and loads its options from a XAML resource dictionary, keyed by the task's enum name. It then
' equips the context's ResultSet with a search engine, search criteria and filter, each created by
' reflection from a class name taken from those options. The options must be loaded before the
' three Create calls, because those calls read their class names from the options.
Imports System.Windows

Public Class CalendarTaskEngine
    ''' <summary>
    ''' Computed once per process and used as the namespace prefix for class names. With an assembly
    ''' named X, the name "StaffEventCalendarSearchEngine" resolves as
    ''' "X.StaffEventCalendarSearchEngine", so a resolvable class must live in that namespace.
    ''' </summary>
    Private Shared m_AssemblyName As String = System.Reflection.Assembly.GetExecutingAssembly.GetName.Name

    ''' <summary>
    ''' TaskNameKey.ToString yields the member name, for example "ClinicStaffEventsOnlyTaskContext",
    ''' which must exist as a key in the dictionary at OptionsResourceDictionaryURI. The context
    ''' type needs a public parameterless constructor for Activator.CreateInstance.
    ''' </summary>
    Public Shared Function GetTaskContext(Of TaskContextType As CalendarTaskContextBase)(ByVal TaskNameKey As CalendarOptions.CalendarTaskContexts, ByVal OptionsResourceDictionaryURI As System.Uri) As TaskContextType
        'Get Task Context from Task context types
        Dim lCalendarTaskContext As TaskContextType = Activator.CreateInstance(GetType(TaskContextType))
        'ThrowException if Context cannot be found
        If lCalendarTaskContext Is Nothing Then
            Throw New Exception("CalendarTaskEngine Task context could not be created")
        End If
        'Get applicable task options
        lCalendarTaskContext.CalendarTaskContextOptions = GetCalendarContextOptions(TaskNameKey.ToString, OptionsResourceDictionaryURI)
        '========================================================
        'Set up required objects that are required at creation. 
        '=======================================================
        If lCalendarTaskContext.ResultSet Is Nothing Then
            lCalendarTaskContext.ResultSet = New CalendarResultSetManager
        End If
        ' The engine and criteria options are enums, so their names become class names. The filter
        ' option is already a string and is passed as is.
        lCalendarTaskContext.ResultSet.SearchEngine = CreateSearchEngine(lCalendarTaskContext.CalendarTaskContextOptions.SearchEngineType.ToString)
        lCalendarTaskContext.ResultSet.SearchCriteria = CreateSearchCriteria(lCalendarTaskContext.CalendarTaskContextOptions.SearchCriteriaType.ToString)
        lCalendarTaskContext.ResultSet.Filter = CreateFilter(lCalendarTaskContext.CalendarTaskContextOptions.FilterEngineType)
        Return lCalendarTaskContext
    End Function

    ''' <summary>
    ''' Setting Source loads the dictionary. A WebException during that load maps to the "could not
    ''' load" message. Any other failure, including a value of the wrong type under the key, maps to
    ''' the "could not use" message, and the original exception is not attached. A value that comes
    ''' back as Nothing gets the third message.
    ''' </summary>
    Protected Shared Function GetCalendarContextOptions(ByVal Key As String, ByVal OptionsResourceDictionaryURI As System.Uri) As CalendarTaskContextOptions
        Dim lCalendarTaskContextOptions As New CalendarTaskContextOptions
        Try
            Dim lResourceDictionary As New ResourceDictionary
            lResourceDictionary.Source = OptionsResourceDictionaryURI
            lCalendarTaskContextOptions = lResourceDictionary(Key)

        Catch lException As System.Net.WebException
            Throw New Exception(StringTable.CalendarTaskContextOptions.LoadCalendarContextOptionsErrorMessages.CouldNotLoadLibrary)
        Catch ex As Exception
            Throw New Exception(StringTable.CalendarTaskContextOptions.LoadCalendarContextOptionsErrorMessages.CouldNotUseCalendarContextOptions)
        End Try
        If IsNothing(lCalendarTaskContextOptions) Then
            Throw New Exception(StringTable.CalendarTaskContextOptions.LoadCalendarContextOptionsErrorMessages.CoundNotExtractCalendarContextOptions)
        End If
        Return lCalendarTaskContextOptions
    End Function

    ''' <summary>
    ''' A Nothing or empty name means the task has no filter, so the ResultSet's Filter is left as
    ''' Nothing. An unknown name makes Type.GetType return Nothing; CreateInstance then throws, and
    ''' that exception is wrapped as the inner exception.
    ''' </summary>
    Protected Shared Function CreateFilter(ByVal classType As String) As CalendarFilterBase
        If classType Is Nothing OrElse classType = String.Empty Then
            Return Nothing
        End If
        Dim newFilter As CalendarFilterBase = Nothing
        Try
            Dim filterType As Type = Type.GetType(m_AssemblyName & "." & classType)
            newFilter = Activator.CreateInstance(filterType)
        Catch ex As Exception
            Throw New Exception("CalendarTaskEngine could not create requested Calendar Filter", ex)
        End Try
        Return newFilter
    End Function

    ''' <summary>
    ''' Follows the same resolution rules as CreateFilter. Because the caller passes an enum name,
    ''' the name is never empty in that path.
    ''' </summary>
    Protected Shared Function CreateSearchCriteria(ByVal classType As String) As CalendarSearchCriteriaBase
        If classType Is Nothing OrElse classType = String.Empty Then
            Return Nothing
        End If
        Dim newSearchCriteria As CalendarSearchCriteriaBase = Nothing
        Try
            Dim searchCriteriaType As Type = Type.GetType(m_AssemblyName & "." & classType)
            newSearchCriteria = Activator.CreateInstance(searchCriteriaType)
        Catch ex As Exception
            Throw New Exception("CalendarTaskEngine could not create requested Calendar Search Criteria", ex)
        End Try
        Return newSearchCriteria
    End Function

    ''' <summary>
    ''' Public, unlike the other two creators, so callers can swap in a different engine later. It
    ''' uses the same name resolution and the same error wrapping.
    ''' </summary>
    Public Shared Function CreateSearchEngine(ByVal classType As String) As CalendarSearchEngineBase
        If classType Is Nothing OrElse classType = String.Empty Then
            Return Nothing
        End If
        Dim newSearchEngine As CalendarSearchEngineBase
        Try
            Dim searchEngineType As Type = Type.GetType(m_AssemblyName & "." & classType)
            newSearchEngine = Activator.CreateInstance(searchEngineType)
        Catch ex As Exception
            Throw New Exception("CalendarTaskEngine could not create requested Calendar Search Engine", ex)
        End Try
        Return newSearchEngine
    End Function

End Class
