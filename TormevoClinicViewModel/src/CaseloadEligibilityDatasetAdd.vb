' Provides a popup view model for adding eligibility-dataset detail rows by hand. The constructor
' turns the data level into exactly one of four flags. In Save, that flag decides whether a new
' row stores free text or the selected state, local agency or clinic ID. Save first checks the
' rows already in ManualEntryDetails through CaseloadEligibilityDataset.ValidateDetails. If that
' passes, it closes the popup, appends the row and raises DataSaved with the whole collection.
' Rows leave the list either straight away through RemoveItemCommand or through DeleteDetail,
' which asks for confirmation when the row holds any data.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Model.Lookup

Public Class CaseloadEligibilityDatasetAdd
    Inherits ViewModelBase
#Region "Private Member Variables"
    Private m_ShowPopup As Boolean
    ''' <summary>
    ''' Created with the field, so it is never Nothing. The read-only property hands out this same
    ''' instance to bindings and to DataSaved handlers.
    ''' </summary>
    Private m_ManualEntryDetails As ObservableCollection(Of CaseloadEligibilityDataset.AddedDataSetDetail) = New ObservableCollection(Of CaseloadEligibilityDataset.AddedDataSetDetail)
    Private m_UnitPopulation As Integer
    Private m_DataLevelValue As String
    Private m_IsDataLevelText As Boolean
    Private m_IsDataLevelState As Boolean
    Private m_IsDataLevelLocalAgency As Boolean
    Private m_IsDataLevelClinic As Boolean
#End Region

#Region "Public Events"
    Public Event DataSaved(ByVal data As IEnumerable(Of CaseloadEligibilityDataset.AddedDataSetDetail))
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Only one of the four flags is set to True and the others keep their default False. Any enum
    ''' value other than State, LocalAgency or Clinic falls to Case Else and selects free-text
    ''' entry.
    ''' </summary>
    Public Sub New(ByVal dataLevel As PotentialEligibleTypeEnum)
        Me.DataLevel = dataLevel

        Select Case dataLevel
            Case PotentialEligibleTypeEnum.State
                Me.IsDataLevelState = True
            Case PotentialEligibleTypeEnum.LocalAgency
                Me.IsDataLevelLocalAgency = True
            Case PotentialEligibleTypeEnum.Clinic
                Me.IsDataLevelClinic = True
            Case Else
                Me.IsDataLevelText = True
        End Select
    End Sub
#End Region

#Region "Public Properties"
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    Public ReadOnly Property ManualEntryDetails As ObservableCollection(Of CaseloadEligibilityDataset.AddedDataSetDetail)
        Get
            Return Me.m_ManualEntryDetails
        End Get
    End Property
    ''' <summary>
    ''' Gives the enum member's name, so a dataset built with PotentialEligibleTypeEnum.State shows
    ''' "State".
    ''' </summary>
    Public ReadOnly Property DataLevelText As String
        Get
            Return Me.DataLevel.ToString()
        End Get
    End Property
    ''' <summary>
    ''' The setters of UnitPopulation and DataLevelValue raise no change notification, so values
    ''' flow from the view into these fields but are not pushed back out.
    ''' </summary>
    Public Property UnitPopulation As Integer
        Get
            Return m_UnitPopulation
        End Get
        Set(value As Integer)
            m_UnitPopulation = value
        End Set
    End Property
    Public Property DataLevelValue As String
        Get
            Return Me.m_DataLevelValue
        End Get
        Set(value As String)
            Me.m_DataLevelValue = value
        End Set
    End Property
    Public Property IsDataLevelText As Boolean
        Get
            Return m_IsDataLevelText
        End Get
        Private Set(value As Boolean)
            m_IsDataLevelText = value
            RaisePropertyChanged("IsDataLevelText")
        End Set
    End Property
    Public Property IsDataLevelState As Boolean
        Get
            Return m_IsDataLevelState
        End Get
        Private Set(value As Boolean)
            m_IsDataLevelState = value
            RaisePropertyChanged("IsDataLevelState")
        End Set
    End Property
    Public Property IsDataLevelLocalAgency As Boolean
        Get
            Return m_IsDataLevelLocalAgency
        End Get
        Private Set(value As Boolean)
            m_IsDataLevelLocalAgency = value
            RaisePropertyChanged("IsDataLevelLocalAgency")
        End Set
    End Property
    Public Property IsDataLevelClinic As Boolean
        Get
            Return m_IsDataLevelClinic
        End Get
        Private Set(value As Boolean)
            m_IsDataLevelClinic = value
            RaisePropertyChanged("IsDataLevelClinic")
        End Set
    End Property
    ''' <summary>
    ''' Set once in the constructor and passed to the validator, so the validation rules follow the
    ''' same level as the flags.
    ''' </summary>
    Private Property DataLevel As PotentialEligibleTypeEnum
    Public Property SelectedClinicID As Integer
    Public Property SelectedLocalAgencyID As Integer
    Public Property SelectedStateID As Integer
    Public Property SelectedWICCategoryID As Integer

    ''' <summary>
    ''' These shared lookups return CaseloadEligibilityDataset's own shared dictionaries, so every
    ''' instance binds to the same lists.
    ''' </summary>
    Public Shared ReadOnly Property LocalAgencyNames As Dictionary(Of Integer, String)
        Get
            Return CaseloadEligibilityDataset.LocalAgencyNames
        End Get
    End Property
    Public Shared ReadOnly Property ClinicNames As Dictionary(Of Integer, String)
        Get
            Return CaseloadEligibilityDataset.ClinicNames
        End Get
    End Property
    Public Shared ReadOnly Property StateNames As Dictionary(Of Integer, String)
        Get
            Return CaseloadEligibilityDataset.StateNames
        End Get
    End Property
    Public Shared ReadOnly Property WicCategories As Dictionary(Of Integer, String)
        Get
            Return CaseloadEligibilityDataset.WicCategories
        End Get
    End Property
#End Region

#Region "Commands"
    ''' <summary>
    ''' A new command is built on each read and has no CanExecute. The argument is DirectCast to
    ''' AddedDataSetDetail, so any other type throws InvalidCastException. The row is removed
    ''' without the confirmation that DeleteDetail gives.
    ''' </summary>
    Public ReadOnly Property RemoveItemCommand As ICommand
        Get
            Return New RelayCommand(Sub(o)
                                        ManualEntryDetails.Remove(DirectCast(o, CaseloadEligibilityDataset.AddedDataSetDetail))
                                    End Sub)
        End Get
    End Property
    Public ReadOnly Property SaveCommand As ICommand
        Get
            Return New RelayCommand(Sub(o)
                                        Save()
                                    End Sub)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnCancel(o As Object)
        ShowPopup = False
    End Sub
    ''' <summary>
    ''' Executes DeleteDetail on the passed row. The command is enabled only while
    ''' SecurityManager.HasUpdateAccess returns True for the arguments given.
    ''' </summary>
    Public ReadOnly Property DeleteDataSetDetailCommand As ICommand
        Get
            Return New RelayCommand(Sub(o)
                                        Me.DeleteDetail(DirectCast(o, CaseloadEligibilityDataset.AddedDataSetDetail))
                                    End Sub, Function() SecurityManager.HasUpdateAccess(50069, True))
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Validation runs before anything changes. When it fails, the popup stays open and nothing is
    ''' added or raised.
    ''' </summary>
    Private Sub Save()
        ValidateDetails()
        If Me.IsValid Then
            Me.ShowPopup = False

            Dim newDetail As New CaseloadEligibilityDataset.AddedDataSetDetail() With {
                .UnitPopulation = UnitPopulation
            }
            ' The flags are mutually exclusive, so the final Else is the clinic case. For example,
            ' a LocalAgency dataset with SelectedLocalAgencyID = 7 gives DataElementID = 7. Text
            ' level stores DataLevelValue in DataElement and leaves DataElementID unset.
            If Me.IsDataLevelText Then
                newDetail.DataElement = Me.DataLevelValue
            ElseIf Me.IsDataLevelState Then
                newDetail.DataElementID = Me.SelectedStateID
            ElseIf Me.IsDataLevelLocalAgency Then
                newDetail.DataElementID = Me.SelectedLocalAgencyID
            Else
                newDetail.DataElementID = Me.SelectedClinicID
            End If
            ' A category ID of 0 or below is treated as no selection, so WicCategoryID keeps its
            ' default.
            If (Me.SelectedWICCategoryID > 0) Then
                newDetail.WicCategoryID = Me.SelectedWICCategoryID
            End If

            Me.ManualEntryDetails.Add(newDetail)

            ' Handlers receive the full collection including earlier rows, not just the row added
            ' here.
            RaiseEvent DataSaved(Me.ManualEntryDetails)
        End If
    End Sub
    Private Sub ValidateDetails()
        ' Earlier messages under this key are dropped first, so a passing run leaves no stale
        ' error behind.
        ClearValidationErrors("PotentialEligibleDetails")

        Dim errorMessage As String = CaseloadEligibilityDataset.ValidateDetails(Me.ManualEntryDetails, DataLevel)

        ' A null or empty message means the rows passed. The error summary is shown or hidden to
        ' match either way.
        If Not String.IsNullOrEmpty(errorMessage) Then
            Me.AddValidationError("PotentialEligibleDetails", errorMessage.ToString(), MessageType.Erratum)
            Me.IsValidationErrorSummaryVisible = True
        Else
            Me.IsValidationErrorSummaryVisible = False
        End If
    End Sub
    Private Sub DeleteDetail(detail As CaseloadEligibilityDataset.AddedDataSetDetail)
        ' VB And does not short-circuit, so all three tests run. A row with no element ID, no
        ' category and blank text is removed at once. Any filled field leads to a Yes/No prompt
        ' that carries the row as its passed parameter.
        If (Not detail.DataElementID.HasValue And Not detail.WicCategoryID.HasValue And String.IsNullOrWhiteSpace(detail.DataElement)) Then
            ManualEntryDetails.Remove(detail)
        Else
            ShowMessageBox(StringTable.CaseLoad.PotentialEligible.PromptMessages.DeleteConfirmation, "Delete Confirmation",
                           MessageBoxButton.YesNo, MessageBoxImage.Question, detail, AddressOf OnDeleteConfirmation, False, False)
        End If
    End Sub
    Private Sub OnDeleteConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        ' Removes only when the user chose Yes and the prompt returned the row it was given.
        If e.Result = Windows.MessageBoxResult.Yes And e.PassedParameter IsNot Nothing Then
            ManualEntryDetails.Remove(DirectCast(e.PassedParameter, CaseloadEligibilityDataset.AddedDataSetDetail))
        End If
    End Sub
#End Region
End Class
