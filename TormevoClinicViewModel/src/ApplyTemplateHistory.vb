' Backs a screen that lists the history of schedule templates applied to the current clinic,
' newest first, with a filter by template type and a command to navigate back. The constructor
' reads the clinic ID from ClinicConfiguration and builds the type filter list. It then loads
' every history record once into m_TemplateAppliedModels. OnFilter rebuilds the displayed list of
' TemplateApplied wrappers from that cached set and does not query again. TemplateApplied is a
' read-only wrapper over one model record: it exposes the record's fields for binding and parses
' the record's stored apply-options XML to produce option texts.
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Framework
Imports Tormevo.Model
Imports System.Xml.Linq
Imports Tormevo.Model.AppointmentModule

Public Class ApplyTemplateHistory
    Inherits ViewModelBase

    Private m_CurrentClinicID As Integer
    ''' <summary>
    ''' Unfiltered history, loaded once in the constructor. OnFilter always filters from this list,
    ''' so records are not re-fetched after construction.
    ''' </summary>
    Private m_TemplateAppliedModels As System.Collections.Generic.IList(Of Tormevo.Model.TemplateApplied)
    Private m_SelectedTemplateApplied As TemplateApplied
    ''' <summary>
    ''' Displayed wrappers. This stays Nothing when the clinic has no history, because the
    ''' constructor creates the list only when records exist.
    ''' </summary>
    Private m_TemplateApplieds As System.Collections.Generic.List(Of TemplateApplied)

    Private m_TemplateTypes As List(Of DictionaryEntryHelper)
    Private m_SelectedTemplateType As DictionaryEntryHelper

    Public Sub New()
        m_CurrentClinicID = ClinicConfiguration.Current.ClinicID
        InitialiseTemplateTypes()
        m_TemplateAppliedModels = MasterCalendarDay.GetTemplateApplieds(m_CurrentClinicID)
        If Me.m_TemplateAppliedModels IsNot Nothing AndAlso Me.m_TemplateAppliedModels.Count > 0 Then
            m_TemplateApplieds = New System.Collections.Generic.List(Of TemplateApplied)
            ' Sorted by AppliedDateTime descending so the most recent application is listed first;
            ' OnFilter uses the same ordering.
            For Each tempAppliedModel As Tormevo.Model.TemplateApplied In m_TemplateAppliedModels.OrderByDescending(Function(_T) _T.AppliedDateTime)
                Me.m_TemplateApplieds.Add(New TemplateApplied(tempAppliedModel))
            Next
        End If
    End Sub

    Public Property SelectedTemplateApplied As TemplateApplied
        Get
            Return m_SelectedTemplateApplied
        End Get
        Set(value As TemplateApplied)
            m_SelectedTemplateApplied = value
            RaisePropertyChanged("SelectedTemplateApplied")
        End Set
    End Property

    Public Property TemplateApplieds As System.Collections.Generic.List(Of TemplateApplied)
        Get
            Return m_TemplateApplieds
        End Get
        Set(value As System.Collections.Generic.List(Of TemplateApplied))
            m_TemplateApplieds = value
            RaisePropertyChanged("TemplateApplieds")
        End Set
    End Property

    Public Property TemplateTypes As List(Of DictionaryEntryHelper)
        Get
            Return m_TemplateTypes
        End Get
        Set(value As List(Of DictionaryEntryHelper))
            m_TemplateTypes = value
            RaisePropertyChanged("TemplateTypes")
        End Set
    End Property

    Public Property SelectedTemplateType As DictionaryEntryHelper
        Get
            Return m_SelectedTemplateType
        End Get
        Set(value As DictionaryEntryHelper)
            m_SelectedTemplateType = value
            RaisePropertyChanged("SelectedTemplateType")
        End Set
    End Property

    Private Sub InitialiseTemplateTypes()
        m_TemplateTypes = New List(Of DictionaryEntryHelper)
        m_SelectedTemplateType = Nothing

        ' 99 is the "All" entry: OnFilter treats a selected ID of 99 as matching every template
        ' type. It is added first, so it becomes the default selection at the end of this method.
        m_TemplateTypes.Add(
                    New DictionaryEntryHelper(
                        New DictionaryEntry(99, "All")))

        m_TemplateTypes.Add(
                    New DictionaryEntryHelper(
                        New DictionaryEntry(TemplateType.NonWorkingDate, TemplateType.NonWorkingDate.StringValue())))
        m_TemplateTypes.Add(
            New DictionaryEntryHelper(
                New DictionaryEntry(TemplateType.Holiday, TemplateType.Holiday.StringValue())))

        m_TemplateTypes.Add(
                  New DictionaryEntryHelper(
                      New DictionaryEntry(TemplateType.NonStandardClinicHours, TemplateType.NonStandardClinicHours.StringValue())))

        ' Only one of WorkingResource or WorkingOrder is offered, chosen by the clinic's
        ' UsesResourceBasedTemplates setting, so the list always ends up with five entries.
        If ClinicConfiguration.Current.UsesResourceBasedTemplates Then
            m_TemplateTypes.Add(
                        New DictionaryEntryHelper(
                            New DictionaryEntry(TemplateType.WorkingResource, TemplateType.WorkingResource.StringValue())))
        Else
            m_TemplateTypes.Add(
                         New DictionaryEntryHelper(
                             New DictionaryEntry(TemplateType.WorkingOrder, TemplateType.WorkingOrder.StringValue())))
        End If

        m_SelectedTemplateType = m_TemplateTypes(0)
    End Sub

    Public ReadOnly Property FilterCommand As System.Windows.Input.ICommand
        Get
            ' A new RelayCommand is created each time this property is read.
            Return New RelayCommand(AddressOf OnFilter)
        End Get
    End Property
    Private Sub OnFilter(ByVal e As Object)
        If Me.m_SelectedTemplateType IsNot Nothing Then
            ' With no loaded records, the displayed list is left as it was, but the selection is
            ' still cleared and the change is still raised below.
            If Me.m_TemplateAppliedModels IsNot Nothing AndAlso Me.m_TemplateAppliedModels.Any Then
                Me.m_TemplateApplieds = New System.Collections.Generic.List(Of TemplateApplied)
                For Each tempAppliedModel As Tormevo.Model.TemplateApplied In Me.m_TemplateAppliedModels.OrderByDescending(Function(_T) _T.AppliedDateTime)
                    ' Example: with the All entry (ID 99) selected, every record passes. With the
                    ' Holiday entry selected, only records whose TemplateTypeID equals Holiday's
                    ' value are kept.
                    If tempAppliedModel.TemplateTypeID = SelectedTemplateType.ID OrElse SelectedTemplateType.ID = 99 Then
                        Me.m_TemplateApplieds.Add(New TemplateApplied(tempAppliedModel))
                    End If
                Next
            End If
            ' Clearing the selection through the property raises its own notification. The list
            ' field was replaced directly, so its change has to be raised explicitly.
            Me.SelectedTemplateApplied = Nothing
            RaisePropertyChanged("TemplateApplieds")
        End If
    End Sub

    Public ReadOnly Property CloseCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnClose)
        End Get
    End Property
    Private Sub OnClose(ByVal e As Object)
        ' Publishes a navigate-back event with no payload instead of closing anything itself.
        EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub
End Class

''' <summary>
''' Read-only display wrapper around one Tormevo.Model.TemplateApplied record. It holds nothing but
''' the model reference and computes every value when it is read.
''' </summary>
Public Class TemplateApplied
    Private m_TemplateAppliedModel As Tormevo.Model.TemplateApplied

    Public Sub New(ByVal TemplateAppliedModel As Tormevo.Model.TemplateApplied)
        m_TemplateAppliedModel = TemplateAppliedModel
    End Sub

    Public ReadOnly Property TemplateAppliedModel As Tormevo.Model.TemplateApplied
        Get
            Return m_TemplateAppliedModel
        End Get
    End Property

    Public ReadOnly Property AppliedDateTime As DateTime
        Get
            Return TemplateAppliedModel.AppliedDateTime
        End Get
    End Property

    Public ReadOnly Property FromDate As DateTime
        Get
            Return TemplateAppliedModel.FromDate
        End Get
    End Property

    Public ReadOnly Property ToDate As DateTime
        Get
            Return TemplateAppliedModel.ToDate
        End Get
    End Property

    Public ReadOnly Property TemplateType As String
        Get
            ' Casts the stored integer TemplateTypeID to the TemplateType enum and uses its
            ' StringValue as the display text.
            Return CType(TemplateAppliedModel.TemplateTypeID, TemplateType).StringValue
        End Get
    End Property

    Public ReadOnly Property AppliedTemplateName As String
        Get
            Return TemplateAppliedModel.AppliedTemplateName
        End Get
    End Property

    Public ReadOnly Property AppliedBy As String
        Get
            ' AppliedBy exposes the model's CreatedBy value.
            Return TemplateAppliedModel.CreatedBy
        End Get
    End Property

    Public ReadOnly Property ApplyOptions As ApplyOptionsData
        Get
            ' Parses the record's ApplyOptionData XML string on every read. The option-text
            ' properties below each read this property, so each one parses the XML again.
            ' ApplyOptionData that is not well-formed XML makes XDocument.Load throw.
            Return ApplyOptionsData.LoadApplyOptionsData(XDocument.Load(New System.IO.StringReader(TemplateAppliedModel.ApplyOptionData)))
        End Get
    End Property

    Public ReadOnly Property TemplateAppliedDates As System.Collections.Generic.List(Of TemplateAppliedDate)
        Get
            Return TemplateAppliedModel.TemplateAppliedDates
        End Get
    End Property

    Public ReadOnly Property TemplateAppliedOption As String
        Get
            Return ApplyOptionsData.DisplayString(ApplyOptions)
        End Get
    End Property

    Public ReadOnly Property TemplateHoliDateExceptionOption As String
        Get
            Return ApplyOptions.HoliDateExceptionOptionText
        End Get
    End Property

    Public ReadOnly Property TemplateTxt As String
        Get
            Return ApplyOptions.TemplateText
        End Get
    End Property

    Public ReadOnly Property TemplateNonWorkingDateExceptionOption As String
        Get
            Return ApplyOptions.NonWorkingDateExceptionOptionText
        End Get
    End Property

End Class
