' Collects binding error messages published through the event aggregator so a floating debug
' window can show, select, clear and export them. The constructor subscribes AddMessage to the
' binding error event, so messages arrive without the view asking. Exports go through the shared
' Write routine, which appends one line per call to the file at FilePath.
Imports System.Text
Imports System.IO
Imports System.Windows.Input
Imports Tormevo.Framework
Imports Microsoft.Practices.Composite.Presentation.Events
Public Class DebugWindowVM
    Inherits FloatingWindowViewModelBase
    Private m_UniqueValues As Boolean
    Private m_ErrorMessages As New ThreadSafeObservableCollection(Of String)
    Private m_SelectedErrorMessage As String
    Private m_SelectedErrorMessageDetails As New ThreadSafeObservableCollection(Of String)
    ''' <summary>
    ''' Uniqueness is on by default, so repeated messages are dropped until the window turns it off.
    ''' </summary>
    Public Sub New()
        m_UniqueValues = True
        EventAggregatorservice.EventService.GetEvent(Of FloatingWindowEvents.BindingErrorEvent).Subscribe(AddressOf AddMessage)
    End Sub

#Region "properties"

    Public Property ErrorMessages As IList(Of String)
        Get
            Return m_ErrorMessages
        End Get
        Set(value As IList(Of String))
            ' Setting replaces the backing collection with one built from value and raises a
            ' change so bindings see the new instance.
            m_ErrorMessages = New ThreadSafeObservableCollection(Of String)(value)
            RaisePropertyChanged("ErrorMessages")
        End Set
    End Property
    Public Property SelectedErrorMessage As String
        Get
            Return m_SelectedErrorMessage
        End Get
        Set(value As String)
            ' Parts of a message are separated by semicolons. Each ";" becomes a line break, so
            ' "A;B" shows as two lines, and null or empty values are stored unchanged.
            If Not String.IsNullOrEmpty(value) Then value = value.Replace(";", vbNewLine)
            m_SelectedErrorMessage = value
            RaisePropertyChanged("SelectedErrorMessage")
        End Set
    End Property


    Public Property UniqueValues As Boolean
        Get
            Return m_UniqueValues
        End Get
        Set(value As Boolean)
            m_UniqueValues = value
            RaisePropertyChanged("UniqueValues")
        End Set
    End Property
    Private Shared m_IsActive As Boolean = False
    ''' <summary>
    ''' The default location ends in a backslash because FilePath joins location and name by plain
    ''' concatenation.
    ''' </summary>
    Private Shared m_FileLocation As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "\"
    Private Shared m_FileName As String = "BindingErrorsOutput.csv"
    Public Shared Property FileLocation As String
        Get
            Return m_FileLocation
        End Get
        Set(value As String)
            m_FileLocation = value
        End Set
    End Property
    Public Shared Property FileName As String
        Get
            Return m_FileName
        End Get
        Set(value As String)
            m_FileName = value
        End Set
    End Property
    Public Shared ReadOnly Property FilePath As String
        Get
            Return FileLocation & FileName
        End Get
    End Property

#End Region
#Region "Commands"

    Public ReadOnly Property SaveToExcelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf SaveToExcel)
        End Get
    End Property
    Public ReadOnly Property ClearCommand As ICommand
        Get
            Return New RelayCommand(AddressOf Clear)
        End Get
    End Property
    Public ReadOnly Property SaveToTextCommand As ICommand
        Get
            Return New RelayCommand(AddressOf SaveToText)
        End Get
    End Property
#End Region

#Region "SubRoutines"


    ''' <summary>
    ''' Null messages are skipped. If nothing is selected yet, the first entry of the list becomes
    ''' the selection, so the details fill on the first error.
    ''' </summary>
    Public Sub AddMessage(Message As String)

        If Message IsNot Nothing Then
            If UniqueValues Then
                ErrorMessages.AddUniqueItem(Message)
            Else
                ErrorMessages.Add(Message)
            End If
        End If
        If SelectedErrorMessage Is Nothing Then SelectedErrorMessage = ErrorMessages(0)
    End Sub

    Public Sub SaveToExcel(value As Object)

    End Sub
    ''' <summary>
    ''' Each message is written as its own line, with semicolons and colons turned into commas, so
    ''' "Path:Name;Error" is written as "Path,Name,Error".
    ''' </summary>
    Public Sub SaveToText(value As Object)
        For Each Item In ErrorMessages
            Write(Item.Replace(";", ",").Replace(":", ","))
        Next
    End Sub
    Public Sub Clear(value As Object)
        ' Resetting the selection lets the next AddMessage select the new first entry.
        SelectedErrorMessage = Nothing
        ErrorMessages.Clear()
    End Sub
    ''' <summary>
    ''' Appends by reading the whole file, adding value and a line break, then rewriting it. A
    ''' missing file is created empty first so the reader can open it.
    ''' </summary>
    Public Shared Sub Write(value As String)
        Dim fileText As New StringBuilder
        If IO.File.Exists(FilePath) = False Then

            Using fs = IO.File.Create(FilePath)
            End Using
        End If
        Using fileReader As New StreamReader(FilePath)
            fileText.Append(fileReader.ReadToEnd())
        End Using
        fileText.AppendLine(value)
        Using sw As New StreamWriter(FilePath)
            sw.Write(fileText.ToString)

        End Using
    End Sub

#End Region
#Region "Private SubFunctions"
    ''' <summary>
    ''' Every value is followed by a comma, so (1, "a") writes "1,a," as one line.
    ''' </summary>
    Public Shared Sub WriteCS(ParamArray Values() As Object)
        Dim s As New StringBuilder
        For Each value In Values
            s.Append(value)
            s.Append(",")
        Next
        Write(s.ToString)
    End Sub
    Public Shared Sub WriteCS(Values As IList(Of String))
        Dim s As New StringBuilder
        For Each value In Values
            s.Append(value)
            s.Append(",")
        Next
        Write(s.ToString)
    End Sub
#End Region
End Class

''' <summary>
''' A composite event whose payload is an observable collection of FoodInstrumentHelperVM.
''' </summary>
Public Class FIDetailsForInvestigateSearchScreenVoidSingleFIEvent
    Inherits CompositePresentationEvent(Of System.Collections.ObjectModel.ObservableCollection(Of FoodInstrumentHelperVM))

End Class
