' Works out new slots for a set of selected clinic appointments, lets the user confirm and save
' them all at once, and builds a printable list of families to contact. The constructor only
' stores the clinic, date, appointment IDs and staff option. OnRescheduleInMass, run through its
' command or by any change to UseSameStaff, does the availability search in the background and
' fills AppointmentsToReSchedule and AppointmentsToReSchedulePrinterFields. The reschedule command
' checks for a reason and asks for confirmation, and OnRescheduleConfirm then saves every proposed
' appointment in one call. So the search must finish before a reschedule can save anything, and
' callers learn the outcome through the RescheduleCompleted, RescheduleCancelled and
' ShowOrHidePrintPreview events.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Documents
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Model
Imports Microsoft.Practices.Composite.Events

''' <summary>
''' Each instance is bound to one clinic, one date and one list of appointment IDs, all fixed at
''' construction. Anything that should react to the outcome listens to the three public events
''' rather than polling properties.
''' </summary>
Public Class RescheduleAppointmentsInMass
    Inherits ViewModelBase


    ''' <summary>
    ''' Passed unchanged to the availability search every time it runs; nothing in this class
    ''' changes it after construction.
    ''' </summary>
    Private m_ClinicID As Integer
    Private m_SelectedDate As Date
    Private m_RescheduleInMassPrintPreview As PrintPreviewTemplate
    Private m_PrintDialog As New System.Windows.Controls.PrintDialog
    ''' <summary>
    ''' Replaced with a fresh list at the start of each search and read only by the print preview. A
    ''' successful save does not clear it, so the preview built right after saving shows the rows
    ''' from the last search.
    ''' </summary>
    Private m_AppointmentsToReSchedulePrinterFields As New List(Of Model.RescheduleAppointmentPrintField)
    Private m_GetPrintPreviewTemplates As PrintPreviewTemplate
    ''' <summary>
    ''' Only stores its arguments and does not search. UseSameStaff starts out equal to
    ''' IsResourceBasedClinic and is written through its field, so the property setter's reload does
    ''' not fire yet. The ID list is kept by reference, so clearing it later on cancel or on success
    ''' also empties the list the caller passed in.
    ''' </summary>
    Public Sub New(ClinicID As Integer, SelectedDate As Date, SelectedAppointmentIDs As List(Of Integer), IsResourceBasedClinic As Boolean)
        m_ClinicID = ClinicID
        m_SelectedDate = SelectedDate
        m_AppointmentIDs = SelectedAppointmentIDs
        m_IsAnyoneOfAppointmentsAreResourceBased = IsResourceBasedClinic
        m_UseSameStaff = IsResourceBasedClinic
    End Sub
    ''' <summary>
    ''' Field initializers run before the constructor body, so this empty list is always replaced by
    ''' the caller's list. OnReschedule treats Nothing here the same as an empty selection and does
    ''' nothing.
    ''' </summary>
    Private m_AppointmentIDs As New List(Of Integer)
    ''' <summary>
    ''' Holds one item per appointment the search returned, pairing the original model with its
    ''' proposed replacement. It is replaced as a whole by the search and emptied on cancel or after
    ''' a successful save.
    ''' </summary>
    Private m_AppointmentsToReSchedule As New ObservableCollection(Of RescheduleInMassAppointmentItem)

    ''' <summary>
    ''' The setter raises a change notification so bindings follow a replacement collection. Clear()
    ''' on the current instance notifies through the collection itself and does not pass through
    ''' here.
    ''' </summary>
    Public Property AppointmentsToReSchedule As ObservableCollection(Of RescheduleInMassAppointmentItem)
        Get
            Return m_AppointmentsToReSchedule
        End Get
        Set(value As ObservableCollection(Of RescheduleInMassAppointmentItem))
            m_AppointmentsToReSchedule = value
            RaisePropertyChanged("AppointmentsToReSchedule")
        End Set
    End Property


    ''' <summary>
    ''' Passed to AddOrUpdateAppointments along with the calendar flag when the appointments are
    ''' saved; this class only stores it.
    ''' </summary>
    Private m_MarkAssetSlotsAsAvailable As Boolean
    Private m_MarkCalendarSlotsAsAvailable As Boolean
    ''' <summary>
    ''' OnRescheduleConfirm reads the ID straight from this field. That is only reached after
    ''' OnReschedule has checked that a reason is set.
    ''' </summary>
    Private m_AppointmentRescheduleReason As AppointmentRescheduleReason
    Private m_ShowPopUp As Boolean
    Private m_PCommentText As String
    ''' <summary>
    ''' Written only by the search task. The public property has no setter, so the task raises its
    ''' change notification by hand.
    ''' </summary>
    Private m_IsRescheduleButtonEnabled As Boolean
    Private m_IsReScheduleInMassLoading As Boolean
    ''' <summary>
    ''' Sent to the availability search as its same-staff argument.
    ''' </summary>
    Private m_UseSameStaff As Boolean
    Private m_IsAnyoneOfAppointmentsAreResourceBased As Boolean

    Public Property IsReScheduleInMassLoading As Boolean
        Get
            Return m_IsReScheduleInMassLoading
        End Get
        Set(value As Boolean)
            m_IsReScheduleInMassLoading = value
            RaisePropertyChanged("IsReScheduleInMassLoading")
        End Set
    End Property

    ''' <summary>
    ''' Any assignment, even of the same value, throws away the current proposals and searches again
    ''' with the new flag. The loading flag is raised before Clear() so the view shows progress
    ''' instead of an empty list; OnRescheduleInMass sets the flag again itself.
    ''' </summary>
    Public Property UseSameStaff As Boolean
        Get
            Return m_UseSameStaff
        End Get
        Set(value As Boolean)
            m_UseSameStaff = value
            IsReScheduleInMassLoading = True
            AppointmentsToReSchedule.Clear()
            OnRescheduleInMass(Nothing)
            RaisePropertyChanged("UseSameStaff")
        End Set
    End Property


    Public Event RescheduleCompleted()
    Public Event RescheduleCancelled()
    Public Event ShowOrHidePrintPreview(ShowOrHideOption As Boolean)
    Public Property MarkAssetSlotsAsAvailable As Boolean
        Get
            Return m_MarkAssetSlotsAsAvailable
        End Get
        Set(value As Boolean)
            m_MarkAssetSlotsAsAvailable = value
            RaisePropertyChanged("MarkAssetSlotsAsAvailable")
        End Set
    End Property
    Public Property MarkCalendarSlotsAsAvailable As Boolean
        Get
            Return m_MarkCalendarSlotsAsAvailable
        End Get
        Set(value As Boolean)
            m_MarkCalendarSlotsAsAvailable = value
            RaisePropertyChanged("MarkCalendarSlotsAsAvailable")
        End Set
    End Property

    ''' <summary>
    ''' Old errors are cleared first, so picking a valid reason removes an earlier message, and
    ''' setting Nothing adds the error back. UpdateErrorSummary is published in both cases so an
    ''' error summary can refresh.
    ''' </summary>
    Public Property AppointmentRescheduleReason As AppointmentRescheduleReason
        Get
            Return m_AppointmentRescheduleReason
        End Get
        Set(value As AppointmentRescheduleReason)
            ClearValidationErrors("AppointmentRescheduleReason")
            m_AppointmentRescheduleReason = value
            If (value Is Nothing) Then
                AddValidationError("AppointmentRescheduleReason", "Please Select a Reschedule Reason", MessageType.Erratum)
            End If
            RaisePropertyChanged("AppointmentRescheduleReason")
            EventAggregatorservice.EventService.GetEvent(Of CalendarViewModelBase(Of ClinicCalendarTaskContext).UpdateErrorSummary).Publish(True)
        End Set
    End Property

    Public Property ShowPopUp As Boolean
        Get
            Return m_ShowPopUp
        End Get
        Set(value As Boolean)
            m_ShowPopUp = value
            RaisePropertyChanged("ShowPopUp")
        End Set
    End Property

    Public Property PCommentText As String
        Get
            Return m_PCommentText
        End Get
        Set(value As String)
            m_PCommentText = value
            RaisePropertyChanged("PCommentText")
        End Set
    End Property

    ''' <summary>
    ''' Stays False until a search finishes, and is recalculated only by that search.
    ''' </summary>
    Public ReadOnly Property IsRescheduleButtonEnabled As Boolean
        Get
            Return m_IsRescheduleButtonEnabled

        End Get
    End Property
    Public ReadOnly Property IsAnyoneOfAppointmentsAreResourceBased As Boolean
        Get
            Return m_IsAnyoneOfAppointmentsAreResourceBased

        End Get
    End Property
    ''' <summary>
    ''' Builds a new list on each read from the configured reasons, keeping only those flagged both
    ''' IsClinic and IsActive.
    ''' </summary>
    Public ReadOnly Property AppointmentRescheduleReasons As IList(Of AppointmentRescheduleReason)
        Get
            Return ConfigurationVM.AppointmentRescheduleReasons.Where(Function(_CR) _CR.AppointmentRescheduleReasonModel.IsClinic AndAlso _CR.AppointmentRescheduleReasonModel.IsActive).ToList
        End Get
    End Property


    ''' <summary>
    ''' Each read wraps OnReschedule in a new RelayCommand. None of the commands in this class is
    ''' given a can-execute check here.
    ''' </summary>
    Public ReadOnly Property RescheduleCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnReschedule)
        End Get
    End Property

    ''' <summary>
    ''' Runs OnRescheduleCancel, which resets the state and raises RescheduleCancelled.
    ''' </summary>
    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnRescheduleCancel)
        End Get
    End Property
    ''' <summary>
    ''' The command parameter reaches OnRescheduleInMass but is not used by the search.
    ''' </summary>
    Public ReadOnly Property RescheduleInMassCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnRescheduleInMass)
        End Get
    End Property

    Public Property GetPrintPreviewTemplates As PrintPreviewTemplate
        Get
            Return m_GetPrintPreviewTemplates
        End Get
        Set(ByVal Value As PrintPreviewTemplate)
            m_GetPrintPreviewTemplates = Value
            RaisePropertyChanged("GetPrintPreviewTemplates")
        End Set
    End Property

    Public Property AppointmentsToReSchedulePrinterFields As List(Of Model.RescheduleAppointmentPrintField)
        Get
            Return m_AppointmentsToReSchedulePrinterFields
        End Get
        Set(ByVal Value As List(Of Model.RescheduleAppointmentPrintField))
            m_AppointmentsToReSchedulePrinterFields = Value
            RaisePropertyChanged("AppointmentsToReSchedulePrinterFields")
        End Set
    End Property

    ''' <summary>
    ''' Replaced with a new template every time a preview is built.
    ''' </summary>
    Public Property RescheduleInMassPrintPreview As PrintPreviewTemplate
        Get
            Return m_RescheduleInMassPrintPreview
        End Get
        Set(ByVal Value As PrintPreviewTemplate)
            m_RescheduleInMassPrintPreview = Value
            RaisePropertyChanged("RescheduleInMassPrintPreview")
        End Set
    End Property

    Public ReadOnly Property RescheduleInMassPrintPreviewCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnRescheduleInMassPrintPreview)
        End Get
    End Property

    ''' <summary>
    ''' OnRescheduleInMassPrint casts the command parameter to a Grid, so the binding must pass the
    ''' Grid to print.
    ''' </summary>
    Public ReadOnly Property RescheduleInMassPrintCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnRescheduleInMassPrint)
        End Get
    End Property

    ''' <summary>
    ''' Does nothing when no appointment IDs were given. Otherwise it either opens a confirmation
    ''' dialog or, without a reason, sets the same validation error the property setter uses.
    ''' </summary>
    Private Sub OnReschedule(ByVal Value As Object)
        If m_AppointmentIDs IsNot Nothing AndAlso m_AppointmentIDs.Count > 0 Then
            ClearValidationErrors("AppointmentRescheduleReason")
            If AppointmentRescheduleReason IsNot Nothing Then
                ' Nothing is saved yet. OnRescheduleConfirm receives the pressed button and saves
                ' only on OK.
                ShowMessageBox("Are you sure you want to reschedule selected appointments?", "Confirmation", MessageBoxButton.OkCancel, MessageBoxImage.Information, New MessageBoxVM.AButtonPressedEventHandler(AddressOf OnRescheduleConfirm), False)
            Else
                ' Repeats the setter's Nothing branch by hand, because the property is not being
                ' assigned here and its setter would not run.
                AddValidationError("AppointmentRescheduleReason", "Please Select a Reschedule Reason", MessageType.Erratum)
                RaisePropertyChanged("AppointmentRescheduleReason")
                EventAggregatorservice.EventService.GetEvent(Of CalendarViewModelBase(Of ClinicCalendarTaskContext).UpdateErrorSummary).Publish(True)
            End If
        End If
    End Sub
    


    ''' <summary>
    ''' Leaves no proposal, comment or ID selection behind before telling listeners the operation
    ''' was abandoned.
    ''' </summary>
    Private Sub OnRescheduleCancel(ByVal Value As Object)
        ' This is the caller's own list, so the caller sees it emptied too.
        m_AppointmentIDs.Clear()
        PCommentText = String.Empty
        AppointmentsToReSchedule.Clear()
        ShowPopUp = False
        RaiseEvent RescheduleCancelled()
    End Sub


    ''' <summary>
    ''' Builds a FlowDocument with a title, the reason when one is set, and one 18-column table. For
    ''' each family it adds a blank row, a Family Details label, a heading row and a values row,
    ''' then an Individual Appointment Details row. For each participant it adds four more rows:
    ''' name headings, name values, old date and time, and new date and time. The document is
    ''' wrapped in a PrintPreviewTemplate and shown.
    ''' </summary>
    Private Sub OnRescheduleInMassPrintPreview(ByVal Value As Object)
        Dim ReSchedulePrintDocument As System.Windows.Documents.FlowDocument = New System.Windows.Documents.FlowDocument()
        Dim ReScheduleDocumentTitle As System.Windows.Documents.Paragraph = New System.Windows.Documents.Paragraph()
        ReScheduleDocumentTitle.FontSize = 18
        ReScheduleDocumentTitle.TextAlignment = System.Windows.TextAlignment.Center
        ReScheduleDocumentTitle.TextDecorations = System.Windows.TextDecorations.Underline
        ReScheduleDocumentTitle.Inlines.Add(New System.Windows.Documents.Bold(New System.Windows.Documents.Run("Rescheduled Appointments")))
        ReSchedulePrintDocument.Blocks.Add(ReScheduleDocumentTitle)

        If AppointmentRescheduleReason IsNot Nothing Then
            ReScheduleDocumentTitle = New System.Windows.Documents.Paragraph()
            ReScheduleDocumentTitle.FontSize = 16
            ReScheduleDocumentTitle.TextAlignment = System.Windows.TextAlignment.Center
            ReScheduleDocumentTitle.Inlines.Add(New System.Windows.Documents.Bold(New System.Windows.Documents.Run("Rescheduled Reason: " & AppointmentRescheduleReason.Name)))
            ReSchedulePrintDocument.Blocks.Add(ReScheduleDocumentTitle)
        End If

        ' Table
        Dim FamilyParticipantAppointmentDetailTable As New System.Windows.Documents.Table
        ' The table is added to the document before any rows exist. Rows added later still appear
        ' because the document holds this same table object.
        ReSchedulePrintDocument.Blocks.Add(FamilyParticipantAppointmentDetailTable)
        FamilyParticipantAppointmentDetailTable.FontSize = 12
        FamilyParticipantAppointmentDetailTable.Padding = New Windows.Thickness(0)
        FamilyParticipantAppointmentDetailTable.TextAlignment = 0 '0 = Left

        ' Every row's ColumnSpan values add up to these 18 columns. For example, the family rows
        ' use 2+5+5+3+3, participant rows use 1+3+7+7, and date rows use 1+1+8+8.
        Dim NumOfColumns = 18
        For i = 0 To NumOfColumns - 1
            FamilyParticipantAppointmentDetailTable.Columns.Add(New System.Windows.Documents.TableColumn)
        Next

        ' All rows go into this single row group, always reached as RowGroups(0).
        FamilyParticipantAppointmentDetailTable.RowGroups.Add(New System.Windows.Documents.TableRowGroup)
        Dim tr As System.Windows.Documents.TableRow = New System.Windows.Documents.TableRow
        Dim par As System.Windows.Documents.Paragraph = New System.Windows.Documents.Paragraph
        Dim tc As System.Windows.Documents.TableCell = New System.Windows.Documents.TableCell
        Dim tl As System.Windows.Documents.List = New System.Windows.Documents.List
        Dim tli As System.Windows.Documents.Paragraph = New System.Windows.Documents.Paragraph
        ' Holds the index of the next row to be appended. Each block appends an empty row and then
        ' fetches it by rownum, so rownum must rise exactly once per appended row or a later block
        ' would edit the wrong row.
        Dim rownum As Integer = 0

        ' When the list is Nothing, the document holds only the titles and an empty table.
        If AppointmentsToReSchedulePrinterFields IsNot Nothing Then
            For Each FamilyDetail As Model.RescheduleAppointmentPrintField In AppointmentsToReSchedulePrinterFields

                'Family Details
                'Blank  row
                FamilyParticipantAppointmentDetailTable.RowGroups(0).Rows.Add(New System.Windows.Documents.TableRow())
                ' Starts a blank spacer row whose single cell spans all 18 columns.
                tr = FamilyParticipantAppointmentDetailTable.RowGroups(0).Rows(rownum)
                par = New Paragraph
                par.Inlines.Add(New System.Windows.Documents.Run)
                par.Margin = New Thickness(0)
                par.Padding = New Thickness(0)
                par.LineHeight = 20
                tc = New System.Windows.Documents.TableCell
                tc.BorderBrush = Windows.Media.Brushes.Black
                tc.BorderThickness = New Windows.Thickness(0, 0, 0, 0)
                tc.Blocks.Add(par)
                tr.Cells.Add(tc)
                tr.Cells(0).ColumnSpan = 18
                rownum += 1

                'Blank  row
                FamilyParticipantAppointmentDetailTable.RowGroups(0).Rows.Add(New System.Windows.Documents.TableRow())
                tr = FamilyParticipantAppointmentDetailTable.RowGroups(0).Rows(rownum)
                par = New Paragraph
                par.Inlines.Add(New System.Windows.Documents.Bold(New System.Windows.Documents.Run("Family Details")))
                par.Margin = New Thickness(0)
                par.Padding = New Thickness(0)
                par.LineHeight = 20
                tc = New System.Windows.Documents.TableCell
                tc.BorderBrush = Windows.Media.Brushes.Black
                ' Thickness runs left, top, right, bottom, so this draws only a 1-unit line under
                ' the label.
                tc.BorderThickness = New Windows.Thickness(0, 0, 0, 1)
                tc.Blocks.Add(par)
                tr.Cells.Add(tc)
                tr.Cells(0).ColumnSpan = 18
                rownum += 1

                'Heading

                FamilyParticipantAppointmentDetailTable.RowGroups(0).Rows.Add(New System.Windows.Documents.TableRow())
                tr = FamilyParticipantAppointmentDetailTable.RowGroups(0).Rows(rownum)
                par = New Paragraph
                par.Inlines.Add(New System.Windows.Documents.Bold(New System.Windows.Documents.Run("Family ID")))
                par.Margin = New Thickness(0)
                par.Padding = New Thickness(0)
                tc = New System.Windows.Documents.TableCell
                tc.BorderBrush = Windows.Media.Brushes.Black
                tc.BorderThickness = New Windows.Thickness(0, 0, 0, 1)
                tc.Blocks.Add(par)
                tr.Cells.Add(tc)
                par = New Paragraph
                par.Inlines.Add(New System.Windows.Documents.Bold(New System.Windows.Documents.Run("Parent Guardian Name")))
                par.Margin = New Thickness(0)
                par.Padding = New Thickness(0)
                tc = New System.Windows.Documents.TableCell
                tc.BorderBrush = Windows.Media.Brushes.Black
                tc.BorderThickness = New Windows.Thickness(0, 0, 0, 1)
                tc.Blocks.Add(par)
                tr.Cells.Add(tc)
                par = New Paragraph
                par.Inlines.Add(New System.Windows.Documents.Bold(New System.Windows.Documents.Run("Preferred Method of Contact")))
                par.Margin = New Thickness(0)
                par.Padding = New Thickness(0)
                tc = New System.Windows.Documents.TableCell
                tc.BorderBrush = Windows.Media.Brushes.Black
                tc.BorderThickness = New Windows.Thickness(0, 0, 0, 1)
                tc.Blocks.Add(par)
                tr.Cells.Add(tc)
                par = New Paragraph
                par.Inlines.Add(New System.Windows.Documents.Bold(New System.Windows.Documents.Run("Primary Phone Number")))
                par.Margin = New Thickness(0)
                par.Padding = New Thickness(0)
                tc = New System.Windows.Documents.TableCell
                tc.BorderBrush = Windows.Media.Brushes.Black
                tc.BorderThickness = New Windows.Thickness(0, 0, 0, 1)
                tc.Blocks.Add(par)
                tr.Cells.Add(tc)
                par = New Paragraph
                par.Inlines.Add(New System.Windows.Documents.Bold(New System.Windows.Documents.Run("E-Mail Address")))
                par.Margin = New Thickness(0)
                par.Padding = New Thickness(0)
                tc = New System.Windows.Documents.TableCell
                tc.BorderBrush = Windows.Media.Brushes.Black
                tc.BorderThickness = New Windows.Thickness(0, 0, 0, 1)
                tc.Blocks.Add(par)
                tr.Cells.Add(tc)
                ' These spans must match the values row further down so each value sits under its
                ' heading.
                tr.Cells(0).ColumnSpan = 2
                tr.Cells(1).ColumnSpan = 5
                tr.Cells(2).ColumnSpan = 5
                tr.Cells(3).ColumnSpan = 3
                tr.Cells(4).ColumnSpan = 3
                rownum += 1

                ' Values  
                FamilyParticipantAppointmentDetailTable.RowGroups(0).Rows.Add(New System.Windows.Documents.TableRow())
                tr = FamilyParticipantAppointmentDetailTable.RowGroups(0).Rows(rownum)
                par = New Paragraph
                par.Inlines.Add(New System.Windows.Documents.Run(FamilyDetail.FamilyID.ToString()))
                par.Margin = New Thickness(0)
                par.Padding = New Thickness(0)
                par.LineHeight = 20
                tc = New System.Windows.Documents.TableCell
                tc.BorderBrush = Windows.Media.Brushes.Black
                tc.BorderThickness = New Windows.Thickness(0)
                tc.Blocks.Add(par)
                tr.Cells.Add(tc)
                par = New Paragraph
                par.Inlines.Add(New System.Windows.Documents.Run(FamilyDetail.ParentGuardianName))
                par.Margin = New Thickness(0)
                par.Padding = New Thickness(0)
                tc = New System.Windows.Documents.TableCell
                tc.BorderBrush = Windows.Media.Brushes.Black
                tc.BorderThickness = New Windows.Thickness(0)
                tc.Blocks.Add(par)
                tr.Cells.Add(tc)
                par = New Paragraph
                ' Name is read without a check, so every print field needs a
                ' PreferredMethodOfContact.
                par.Inlines.Add(New System.Windows.Documents.Run(FamilyDetail.PreferredMethodOfContact.Name))
                par.Margin = New Thickness(0)
                par.Padding = New Thickness(0)
                tc = New System.Windows.Documents.TableCell
                tc.BorderBrush = Windows.Media.Brushes.Black
                tc.BorderThickness = New Windows.Thickness(0)
                tc.Blocks.Add(par)
                tr.Cells.Add(tc)
                par = New Paragraph
                'Code(from VB 6.0) to get the first available item from ListofPhones)
                If FamilyDetail.ListofPhones IsNot Nothing Then
                    If FamilyDetail.ListofPhones.Count > 0 Then

                        Dim familyPhone As Phone
                        familyPhone = (From phones In FamilyDetail.ListofPhones
                                              Where phones.IsPrimary).FirstOrDefault

                        If familyPhone IsNot Nothing Then
                            ' The fallback may be the same primary phone if it is first in the
                            ' list.
                            If familyPhone.Number Is Nothing Then familyPhone = (From phones In FamilyDetail.ListofPhones
                                                  Select phones).FirstOrDefault
                            ' Mid is 1-based, so it takes characters 4 to 6. With Left and Right
                            ' taking the ends, the number 5551234567 prints as (555) 123-4567.
                            par.Inlines.Add(New System.Windows.Documents.Run(("(" & ViewModelExtentionMethods.Left(familyPhone.Number, 3)) + ") " + Mid(familyPhone.Number, 4, 3) + "-" + ViewModelExtentionMethods.Right(familyPhone.Number, 4)))
                        Else
                            familyPhone = (From phones In FamilyDetail.ListofPhones
                                               Select phones).FirstOrDefault
                            If familyPhone IsNot Nothing Then
                                par.Inlines.Add(New System.Windows.Documents.Run(("(" & ViewModelExtentionMethods.Left(familyPhone.Number, 3)) + ") " + Mid(familyPhone.Number, 4, 3) + "-" + ViewModelExtentionMethods.Right(familyPhone.Number, 4)))
                            Else
                                ' The empty run keeps this cell in place. The row needs five
                                ' cells, because ColumnSpan is later set on Cells(0) through
                                ' Cells(4).
                                par.Inlines.Add(New System.Windows.Documents.Run(""))
                            End If
                        End If
                    Else
                        par.Inlines.Add(New System.Windows.Documents.Run(""))
                    End If
                Else
                    par.Inlines.Add(New System.Windows.Documents.Run(""))
                End If

                par.Margin = New Thickness(0)
                par.Padding = New Thickness(0)
                par.LineHeight = 20
                tc = New System.Windows.Documents.TableCell
                tc.BorderBrush = Windows.Media.Brushes.Black
                tc.BorderThickness = New Windows.Thickness(0)
                tc.Blocks.Add(par)
                tr.Cells.Add(tc)

                par = New Paragraph
                ' A missing address still adds a cell, keeping the five-cell layout the span
                ' settings rely on.
                If FamilyDetail.EmailAddress IsNot Nothing Then
                    par.Inlines.Add(New System.Windows.Documents.Run(FamilyDetail.EmailAddress))
                Else
                    par.Inlines.Add(New System.Windows.Documents.Run(""))
                End If
               
                par.Margin = New Thickness(0)
                par.Padding = New Thickness(0)
                par.LineHeight = 20
                tc = New System.Windows.Documents.TableCell
                tc.BorderBrush = Windows.Media.Brushes.Black
                tc.BorderThickness = New Windows.Thickness(0)
                tc.Blocks.Add(par)
                tr.Cells.Add(tc)

                ' Same spans as the heading row so the columns line up.
                tr.Cells(0).ColumnSpan = 2
                tr.Cells(1).ColumnSpan = 5
                tr.Cells(2).ColumnSpan = 5
                tr.Cells(3).ColumnSpan = 3
                tr.Cells(4).ColumnSpan = 3
                rownum += 1

                'Individual Appointment details

                'Blank  row
                FamilyParticipantAppointmentDetailTable.RowGroups(0).Rows.Add(New System.Windows.Documents.TableRow())
                ' The first cell keeps the default span of 1 and the label spans 17, so the label
                ' is indented one column.
                tr = FamilyParticipantAppointmentDetailTable.RowGroups(0).Rows(rownum)
                par = New Paragraph
                par.Inlines.Add(New System.Windows.Documents.Run)
                par.Margin = New Thickness(0)
                par.Padding = New Thickness(0)
                par.LineHeight = 20
                tc = New System.Windows.Documents.TableCell
                tc.BorderBrush = Windows.Media.Brushes.Black
                tc.BorderThickness = New Windows.Thickness(0)
                tc.Blocks.Add(par)
                tr.Cells.Add(tc)
                par = New Paragraph
                par.Inlines.Add(New System.Windows.Documents.Bold(New System.Windows.Documents.Run("Individual Appointment Details")))
                par.Margin = New Thickness(0)
                par.Padding = New Thickness(0)
                tc = New System.Windows.Documents.TableCell
                tc.BorderBrush = Windows.Media.Brushes.Black
                tc.BorderThickness = New Windows.Thickness(0, 0, 0, 1)
                tc.Blocks.Add(par)
                tr.Cells.Add(tc)
                tr.Cells(1).ColumnSpan = 17
                rownum += 1

                ' Each participant produces four rows. The participant list is iterated without a
                ' check, so it must not be Nothing.
                For Each RescheduleParticipant As Model.RescheduleParticipantAppointmentDetail In FamilyDetail.RescheduleParticipantAppointmentDetails

                    'Heading- Participant details
                    FamilyParticipantAppointmentDetailTable.RowGroups(0).Rows.Add(New System.Windows.Documents.TableRow())
                    ' An empty one-column cell indents the participant block under the section
                    ' label.
                    tr = FamilyParticipantAppointmentDetailTable.RowGroups(0).Rows(rownum)
                    par = New Paragraph
                    par.Inlines.Add(New System.Windows.Documents.Run)
                    par.Margin = New Thickness(0)
                    par.Padding = New Thickness(0)
                    par.LineHeight = 20
                    tc = New System.Windows.Documents.TableCell
                    tc.BorderBrush = Windows.Media.Brushes.Black
                    tc.BorderThickness = New Windows.Thickness(0)
                    tc.Blocks.Add(par)
                    tr.Cells.Add(tc)
                    par = New Paragraph
                    par.Inlines.Add(New System.Windows.Documents.Bold(New System.Windows.Documents.Run("Participant ID")))
                    par.Margin = New Thickness(0)
                    par.Padding = New Thickness(0)
                    par.LineHeight = 20
                    tc = New System.Windows.Documents.TableCell
                    tc.BorderBrush = Windows.Media.Brushes.Black
                    tc.BorderThickness = New Windows.Thickness(0, 0, 0, 1)
                    tc.Blocks.Add(par)
                    tr.Cells.Add(tc)
                    par = New Paragraph
                    par.Inlines.Add(New System.Windows.Documents.Bold(New System.Windows.Documents.Run("Participant Name")))
                    par.Margin = New Thickness(0)
                    par.Padding = New Thickness(0)
                    tc = New System.Windows.Documents.TableCell
                    tc.BorderBrush = Windows.Media.Brushes.Black
                    tc.BorderThickness = New Windows.Thickness(0, 0, 0, 1)
                    tc.Blocks.Add(par)
                    tr.Cells.Add(tc)
                    par = New Paragraph
                    par.Inlines.Add(New System.Windows.Documents.Bold(New System.Windows.Documents.Run("Appointment Type")))
                    par.Margin = New Thickness(0)
                    par.Padding = New Thickness(0)
                    tc = New System.Windows.Documents.TableCell
                    tc.BorderBrush = Windows.Media.Brushes.Black
                    tc.BorderThickness = New Windows.Thickness(0, 0, 0, 1)
                    tc.Blocks.Add(par)
                    tr.Cells.Add(tc)
                    tr.Cells(0).ColumnSpan = 1
                    tr.Cells(1).ColumnSpan = 3
                    tr.Cells(2).ColumnSpan = 7
                    tr.Cells(3).ColumnSpan = 7
                    rownum += 1


                    'Values - Participant details

                    FamilyParticipantAppointmentDetailTable.RowGroups(0).Rows.Add(New System.Windows.Documents.TableRow())
                    tr = FamilyParticipantAppointmentDetailTable.RowGroups(0).Rows(rownum)
                    par = New Paragraph
                    par.Inlines.Add(New System.Windows.Documents.Run)
                    par.Margin = New Thickness(0)
                    par.Padding = New Thickness(0)
                    par.LineHeight = 20
                    tc = New System.Windows.Documents.TableCell
                    tc.BorderBrush = Windows.Media.Brushes.Black
                    tc.BorderThickness = New Windows.Thickness(0)
                    tc.Blocks.Add(par)
                    tr.Cells.Add(tc)
                    par = New Paragraph
                    par.Inlines.Add(New System.Windows.Documents.Run(RescheduleParticipant.ParticipantID.ToString()))
                    par.Margin = New Thickness(0)
                    par.Padding = New Thickness(0)
                    par.LineHeight = 20
                    tc = New System.Windows.Documents.TableCell
                    tc.BorderBrush = Windows.Media.Brushes.Black
                    tc.BorderThickness = New Windows.Thickness(0)
                    tc.Blocks.Add(par)
                    tr.Cells.Add(tc)
                    par = New Paragraph
                    par.Inlines.Add(New System.Windows.Documents.Run(RescheduleParticipant.ParticipantName))
                    par.Margin = New Thickness(0)
                    par.Padding = New Thickness(0)
                    tc = New System.Windows.Documents.TableCell
                    tc.BorderBrush = Windows.Media.Brushes.Black
                    tc.BorderThickness = New Windows.Thickness(0)
                    tc.Blocks.Add(par)
                    tr.Cells.Add(tc)
                    par = New Paragraph
                    par.Inlines.Add(New System.Windows.Documents.Run(RescheduleParticipant.AppointmentType))
                    par.Margin = New Thickness(0)
                    par.Padding = New Thickness(0)
                    tc = New System.Windows.Documents.TableCell
                    tc.BorderBrush = Windows.Media.Brushes.Black
                    tc.BorderThickness = New Windows.Thickness(0)
                    tc.Blocks.Add(par)
                    tr.Cells.Add(tc)
                    tr.Cells(0).ColumnSpan = 1
                    tr.Cells(1).ColumnSpan = 3
                    tr.Cells(2).ColumnSpan = 7
                    tr.Cells(3).ColumnSpan = 7
                    rownum += 1

                    'Heading
                    FamilyParticipantAppointmentDetailTable.RowGroups(0).Rows.Add(New System.Windows.Documents.TableRow())
                    ' Two empty leading cells of span 1 indent the date rows further. The old date
                    ' and old time each span 8 columns.
                    tr = FamilyParticipantAppointmentDetailTable.RowGroups(0).Rows(rownum)
                    par = New Paragraph
                    par.Inlines.Add(New System.Windows.Documents.Run)
                    par.Margin = New Thickness(0)
                    par.Padding = New Thickness(0)
                    par.LineHeight = 20
                    tc = New System.Windows.Documents.TableCell
                    tc.BorderBrush = Windows.Media.Brushes.Black
                    tc.BorderThickness = New Windows.Thickness(0)
                    tc.Blocks.Add(par)
                    tr.Cells.Add(tc)
                    par = New Paragraph
                    par.Inlines.Add(New System.Windows.Documents.Bold(New System.Windows.Documents.Run))
                    par.Margin = New Thickness(0)
                    par.Padding = New Thickness(0)
                    par.LineHeight = 20
                    tc = New System.Windows.Documents.TableCell
                    tc.BorderBrush = Windows.Media.Brushes.Black
                    tc.BorderThickness = New Windows.Thickness(0)
                    tc.Blocks.Add(par)
                    tr.Cells.Add(tc)
                    par = New Paragraph
                    ' Only the date part is printed, in the current culture's short date format.
                    ' The time text is appended exactly as stored.
                    par.Inlines.Add(New System.Windows.Documents.Bold(New System.Windows.Documents.Run("Old Scheduled Date: " & RescheduleParticipant.OldScheduledDate.Date.ToShortDateString())))
                    par.Margin = New Thickness(0)
                    par.Padding = New Thickness(0)
                    tc = New System.Windows.Documents.TableCell
                    tc.BorderBrush = Windows.Media.Brushes.Black
                    tc.BorderThickness = New Windows.Thickness(0, 0, 0, 1)
                    tc.Blocks.Add(par)
                    tr.Cells.Add(tc)
                    par = New Paragraph
                    par.Inlines.Add(New System.Windows.Documents.Bold(New System.Windows.Documents.Run("Old Scheduled Time: " & RescheduleParticipant.OldScheduledTime)))
                    par.Margin = New Thickness(0)
                    par.Padding = New Thickness(0)
                    tc = New System.Windows.Documents.TableCell
                    tc.BorderBrush = Windows.Media.Brushes.Black
                    tc.BorderThickness = New Windows.Thickness(0, 0, 0, 1)
                    tc.Blocks.Add(par)
                    tr.Cells.Add(tc)
                    tr.Cells(0).ColumnSpan = 1
                    tr.Cells(1).ColumnSpan = 1
                    tr.Cells(2).ColumnSpan = 8
                    tr.Cells(3).ColumnSpan = 8
                    rownum += 1

                    'Values

                    FamilyParticipantAppointmentDetailTable.RowGroups(0).Rows.Add(New System.Windows.Documents.TableRow())
                    tr = FamilyParticipantAppointmentDetailTable.RowGroups(0).Rows(rownum)
                    par = New Paragraph
                    par.Inlines.Add(New System.Windows.Documents.Run)
                    par.Margin = New Thickness(0)
                    par.Padding = New Thickness(0)
                    par.LineHeight = 20
                    tc = New System.Windows.Documents.TableCell
                    tc.BorderBrush = Windows.Media.Brushes.Black
                    tc.BorderThickness = New Windows.Thickness(0)
                    tc.Blocks.Add(par)
                    tr.Cells.Add(tc)
                    par = New Paragraph
                    par.Inlines.Add(New System.Windows.Documents.Bold(New System.Windows.Documents.Run))
                    par.Margin = New Thickness(0)
                    par.Padding = New Thickness(0)
                    par.LineHeight = 20
                    tc = New System.Windows.Documents.TableCell
                    tc.BorderBrush = Windows.Media.Brushes.Black
                    tc.BorderThickness = New Windows.Thickness(0)
                    tc.Blocks.Add(par)
                    tr.Cells.Add(tc)
                    par = New Paragraph
                    par.Inlines.Add(New System.Windows.Documents.Bold(New System.Windows.Documents.Run("New Scheduled Date: " & RescheduleParticipant.NewScheduledDate.Date.ToShortDateString())))
                    par.Margin = New Thickness(0)
                    par.Padding = New Thickness(0)
                    tc = New System.Windows.Documents.TableCell
                    tc.BorderBrush = Windows.Media.Brushes.Black
                    tc.BorderThickness = New Windows.Thickness(0)
                    tc.Blocks.Add(par)
                    tr.Cells.Add(tc)
                    par = New Paragraph
                    par.Inlines.Add(New System.Windows.Documents.Bold(New System.Windows.Documents.Run("New Scheduled Time: " & RescheduleParticipant.NewScheduledTime)))
                    par.Margin = New Thickness(0)
                    par.Padding = New Thickness(0)
                    tc = New System.Windows.Documents.TableCell
                    tc.BorderBrush = Windows.Media.Brushes.Black
                    tc.BorderThickness = New Windows.Thickness(0)
                    tc.Blocks.Add(par)
                    tr.Cells.Add(tc)
                    tr.Cells(0).ColumnSpan = 1
                    tr.Cells(1).ColumnSpan = 1
                    tr.Cells(2).ColumnSpan = 8
                    tr.Cells(3).ColumnSpan = 8
                    rownum += 1
                Next
            Next
        End If

        ' Page size is taken from a new PrintDialog's printable area, which comes from the default
        ' printer's settings.
        Dim PD = New System.Windows.Controls.PrintDialog
        ReSchedulePrintDocument.PageHeight = PD.PrintableAreaHeight
        ReSchedulePrintDocument.PageWidth = PD.PrintableAreaWidth
        ' The padding is left, top, right, bottom in device-independent units of 1/96 inch. That
        ' gives half-inch sides and bottom and a one-inch top.
        ReSchedulePrintDocument.PagePadding = New System.Windows.Thickness(48, 96, 48, 48)
        ReSchedulePrintDocument.ColumnGap = 1.0
        ReSchedulePrintDocument.ColumnRuleWidth = 1.0
        ' Making the column as wide as the usable page forces a single column. For example, with a
        ' printable width of 816 this is 816 - 1 - 48 - 48 = 719.
        ReSchedulePrintDocument.ColumnWidth = ReSchedulePrintDocument.PageWidth - ReSchedulePrintDocument.ColumnGap - ReSchedulePrintDocument.PagePadding.Left - ReSchedulePrintDocument.PagePadding.Right
        ' A fixed-width font keeps the text width the same from row to row.
        ReSchedulePrintDocument.FontFamily = New System.Windows.Media.FontFamily("courier")
        RescheduleInMassPrintPreview = New PrintPreviewTemplate(ReSchedulePrintDocument)
        ' The handler is attached before ShowPopup is set, so the opening of the popup can already
        ' reach listeners through ShowOrHidePrintPreview.
        AddHandler RescheduleInMassPrintPreview.ShowPopupChanged, AddressOf OnPrintPreviewPopupShowOrHide
        RescheduleInMassPrintPreview.ShowPopup = True
    End Sub

    ''' <summary>
    ''' Forwards the template's popup visibility changes to the owner of this view model.
    ''' </summary>
    Private Sub OnPrintPreviewPopupShowOrHide(NewValue As Boolean)
        RaiseEvent ShowOrHidePrintPreview(NewValue)
    End Sub

    ''' <summary>
    ''' Prints an on-screen Grid by scaling it to fill the printable page within a 25-unit margin on
    ''' each side, then removes the scaling.
    ''' </summary>
    Private Sub OnRescheduleInMassPrint(e As Object)
        Dim Print = New System.Windows.Controls.PrintDialog
        ' CType throws InvalidCastException when the parameter is not a Grid.
        Dim destination As Windows.Controls.Grid = CType(e, System.Windows.Controls.Grid)

        If Print.ShowDialog = True Then
            ' The landscape orientation is set on the ticket after the user has confirmed the
            ' dialog.
            Print.PrintTicket.PageOrientation = Printing.PageOrientation.Landscape

            Dim offsetX As Integer
            Dim offsetY As Integer
            Dim pageWidth As Double
            Dim pageHeight As Double

            ' A 25-unit margin on each side, so 50 units come off each dimension.
            offsetX = 25
            offsetY = 25

            pageWidth = Print.PrintableAreaWidth
            pageHeight = Print.PrintableAreaHeight

            pageWidth = pageWidth - (offsetX * 2)
            pageHeight = pageHeight - (offsetY * 2)

            Dim scale As New Windows.Size(pageWidth, pageHeight)
            ' Width and height are scaled separately, so the grid is stretched when their ratios
            ' differ. For example, a printable area of 816 by 1056 gives 766 by 1006, and a grid
            ' of 383 by 503 is scaled by 2 in both directions.
            Dim scaleX As Double = pageWidth / destination.ActualWidth
            Dim scaleY As Double = pageHeight / destination.ActualHeight
            destination.LayoutTransform = New Windows.Media.ScaleTransform(scaleX, scaleY)

            ' Force the table scale before printing Then unscale it when we're done.
            destination.Measure(scale)
            ' Arranging at the offset shifts the scaled content 25 units in from the top-left of
            ' the page.
            destination.Arrange(New Windows.Rect(offsetX, offsetY, scale.Width, scale.Height))

            ' The second argument is the print job description.
            Print.PrintVisual(destination, "Grid")
            ' Clearing the transform returns the on-screen grid to its normal size after printing.
            destination.LayoutTransform = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Runs only when OK was pressed. It saves all proposed appointments, attaches the shared
    ''' comment, and works out whether any family has to be told of a change within two days.
    ''' </summary>
    Private Sub OnRescheduleConfirm(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Ok Then
            Dim Appointment As Model.Appointment
            ' Today plus two days. For example, if today is the 10th, this is the 12th; a new date
            ' on the 12th adds the family to the call list, and one on the 13th does not.
            Dim lastDayForViewingCommentMade As Date = DateAdd(DateInterval.Day, 2, TormevoDate.Today.Date)

            Dim ListOfFamilyIDs As New List(Of Integer)
            Dim ListOfAppointments As New List(Of Model.Appointment)

            Dim rescheduleInMassAppointment As RescheduleInMassAppointmentItem
            For Each rescheduleInMassAppointment In AppointmentsToReSchedule
                ' The model that is saved is the proposed replacement, not the original
                ' appointment.
                Appointment = rescheduleInMassAppointment.RescheduledAppointmentModel
                Appointment.ID = rescheduleInMassAppointment.AppointmentModel.ID 'rescheduled appointemnt should have same ID as ID of old appointment
                Appointment.AppointmentStatusID = 2 '2 is Redshedule ID
                Appointment.IsRescheduledByOrRequestedByParticipant = False
                ListOfAppointments.Add(Appointment)
                ' The reason comes from the backing field; OnReschedule has already checked that
                ' it is not Nothing.
                Appointment.AppointmentRescheduleReasonID = m_AppointmentRescheduleReason.ID
                ' VB string comparison treats Nothing as equal to String.Empty. So a missing date
                ' or a missing comment skips the comment, the same as an empty one.
                If rescheduleInMassAppointment.RescheduledDate <> String.Empty AndAlso m_PCommentText <> String.Empty Then
                    rescheduleInMassAppointment.ThreadedCommentsVM.CommentItems.Add(New CommentItem With {.CommentText = m_PCommentText, .IsActive = True})
                    ' When the thread saves, only the original AppointmentModel gets the new
                    ' comment thread ID. The replacement model added to the save list is not
                    ' updated here.
                    If rescheduleInMassAppointment.ThreadedCommentsVM.SaveCommentThread(False) Then
                        rescheduleInMassAppointment.AppointmentModel.CommentThreadID = rescheduleInMassAppointment.ThreadedCommentsVM.CommentThreadID
                        rescheduleInMassAppointment.AppointmentModel.AddOrUpdateCommentID(rescheduleInMassAppointment.ThreadedCommentsVM.CommentThreadID)
                    End If
                End If
                ' CDate parses the date text using the current culture. A family can be added once
                ' for each of its appointments; only whether the list is empty matters later.
                If rescheduleInMassAppointment.RescheduledDate <> String.Empty AndAlso CDate(rescheduleInMassAppointment.RescheduledDate) <= lastDayForViewingCommentMade Then

                    ListOfFamilyIDs.Add(rescheduleInMassAppointment.AppointmentModel.FamilyID)
                End If
            Next

            ' All appointments go to the store in one call, together with the two slot-release
            ' flags chosen by the user.
            Dim ConflictingAppointmentIDs = Model.AppointmentModule.AddOrUpdateAppointments(ListOfAppointments, MarkCalendarSlotsAsAvailable, MarkAssetSlotsAsAvailable)
            ' Any -1 among the returned IDs is treated as a booking conflict. Nothing is cleared,
            ' so the user can search again or retry. Nothing, or a list without -1, counts as
            ' success.
            If ConflictingAppointmentIDs IsNot Nothing AndAlso ConflictingAppointmentIDs.Any(Function(_ID) _ID.Equals(-1)) Then
                PostStatusMessage(StringTable.Appointment.Scheduling.AppointmentAvailabilitySearch.QuickAppointmentScheduling.InformationMessages.ConcurrencyBookFailure)
            Else
                ' Success clears the caller's ID list, the comment and the proposals.
                ' AppointmentsToReSchedulePrinterFields is kept for the preview that follows.
                m_AppointmentIDs.Clear()
                PCommentText = String.Empty
                AppointmentsToReSchedule.Clear()
                Dim statusMessageEventArgs = New StatusMessageEventArgs(String.Format("Selected Appointments rescheduled successfully."), StatusMessageTypeEnum.Informational)
                EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent).Publish(statusMessageEventArgs)
                ' If any new date falls within two days, the preview and a note are shown, and
                ' RescheduleCompleted waits until the note is acknowledged. Otherwise it is raised
                ' straight away.
                If ListOfFamilyIDs.Count > 0 Then
                    'Families need to be called about scheduled change.
                    OnRescheduleInMassPrintPreview(e)
                    ShowMessageBox("Families need to be called about scheduled change.", "NOTE", MessageBoxButton.OK, MessageBoxImage.Information, New MessageBoxVM.AButtonPressedEventHandler(AddressOf OnFamilyNotificationAcknowledgement), False)

                Else
                    RaiseEvent RescheduleCompleted()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Turns the loading flag on and runs the search in the background. The completion callback,
    ''' ClearIsReScheduleInMassLoading, turns the flag off again.
    ''' </summary>
    Public Sub OnRescheduleInMass(ByVal Value As Object)
        'show the progress bar
        IsReScheduleInMassLoading = True
        ' The helper receives an array holding one action, plus the method to call when it is
        ' done.
        StartAsynchronousTasksWithCallBack(
            {
            Sub()
                ' All Action calls here are called Asynchronously so be mindful of the UI!
                AppointmentsToReSchedulePrinterFields = New List(Of Model.RescheduleAppointmentPrintField)
                ' The search gets the clinic, the date, the staff option and the selected IDs, and
                ' returns pairs of original and proposed appointments.
                Dim appointmentList = Model.AppointmentModule.GetFirstAvailabilityForRescheduleAppointmentsInMass(m_ClinicID, m_SelectedDate, m_UseSameStaff, m_AppointmentIDs, AppointmentsToReSchedulePrinterFields)
                Dim reschduleInMass = New ObservableCollection(Of RescheduleInMassAppointmentItem)
                For Each appointment In appointmentList
                    ' Item1 and Item2 of each pair are handed to the item constructor in that
                    ' order.
                    reschduleInMass.Add(New RescheduleInMassAppointmentItem(appointment.Item1, appointment.Item2))
                Next
                ' The collection is built locally and assigned once, so listeners see a single
                ' replacement instead of many adds from the background task.
                AppointmentsToReSchedule = reschduleInMass
                ' The button is enabled only when at least one item exists and every item has a
                ' proposed date. For example, three items with one blank date give False, and an
                ' empty result gives False.
                m_IsRescheduleButtonEnabled = If(AppointmentsToReSchedule IsNot Nothing AndAlso AppointmentsToReSchedule.Count > 0, AppointmentsToReSchedule.All(Function(_A) (Not String.IsNullOrEmpty(_A.RescheduledDate))), False)
                RaisePropertyChanged("IsRescheduleButtonEnabled")
            End Sub
            },
            AddressOf ClearIsReScheduleInMassLoading)
    End Sub

    ''' <summary>
    ''' Builds a separate six-column table of phone details. It has a bold 12-point header row and
    ''' five cells per phone: the number, the type name, and "True" or blank for the primary,
    ''' do-not-call and auto-dial flags.
    ''' </summary>
    Private Function AddPhoneTable(listofPhones As List(Of Phone)) As System.Windows.Documents.Table
        Dim PhoneTable = New System.Windows.Documents.Table
        ' CellSpacing puts 10 units between cells.
        PhoneTable.CellSpacing = 10

        For i = 0 To 5
            PhoneTable.Columns.Add(New System.Windows.Documents.TableColumn)
        Next

        PhoneTable.RowGroups.Add(New System.Windows.Documents.TableRowGroup)
        Dim tr As System.Windows.Documents.TableRow = New System.Windows.Documents.TableRow
        PhoneTable.RowGroups(0).Rows.Add(New System.Windows.Documents.TableRow())
        tr = PhoneTable.RowGroups(0).Rows(0)
        ' The font settings are applied to the header row object, so they also apply to any cells
        ' later added to that same row.
        tr.FontSize = 12
        tr.FontWeight = System.Windows.FontWeights.Bold
        tr.Cells.Add(New System.Windows.Documents.TableCell(New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run("Telephone Number"))))
        tr.Cells.Add(New System.Windows.Documents.TableCell(New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run("Type"))))
        tr.Cells.Add(New System.Windows.Documents.TableCell(New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run("Primary"))))
        tr.Cells.Add(New System.Windows.Documents.TableCell(New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run("Do not call"))))
        tr.Cells.Add(New System.Windows.Documents.TableCell(New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run("Auto dailer"))))

        Dim y As Integer
        y = listofPhones.Count + 1
        ' listofPhones is read without a check, so it must not be Nothing.
        For i As Integer = 2 To y - 1
            tr.Cells.Add(New System.Windows.Documents.TableCell(New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(listofPhones(i - 2).Number.ToString))))
            tr.Cells.Add(New System.Windows.Documents.TableCell(New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(listofPhones(i - 2).Type.Name))))
            tr.Cells.Add(New System.Windows.Documents.TableCell(New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(If(listofPhones(i - 2).IsPrimary = True, "True", "")))))
            tr.Cells.Add(New System.Windows.Documents.TableCell(New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(If(listofPhones(i - 2).IsDoNotCall = True, "True", "")))))
            tr.Cells.Add(New System.Windows.Documents.TableCell(New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(If(listofPhones(i - 2).IsAutoDial = True, "True", "")))))
        Next

        Return PhoneTable
    End Function

    ''' <summary>
    ''' Passed as the completion callback of the background search to clear the loading flag.
    ''' </summary>
    Private Sub ClearIsReScheduleInMassLoading()
        IsReScheduleInMassLoading = False
    End Sub

    ''' <summary>
    ''' Closing the family-call note is what finally reports the reschedule as complete.
    ''' </summary>
    Private Sub OnFamilyNotificationAcknowledgement(ByVal Value As Object)
        RaiseEvent RescheduleCompleted()
    End Sub

End Class
