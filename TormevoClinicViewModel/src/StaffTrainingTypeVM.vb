' Wraps one Model.StaffTrainingType for binding: each editable property writes straight through to
' the model, sets PageIsDirty and raises a change notification. The DueDateInDays value present at
' construction is kept separately so HasDueDateInDaysChanged can compare against it. Save passes
' persistence to the model. The shared functions load models and wrap each one in a new view
' model.
Imports System.Collections.Generic

Public Class StaffTrainingTypeVM
    Inherits ViewModelBase

#Region "   Private Variables"
    Private m_StaffTrainingType As New Model.StaffTrainingType
    Private m_originalDueDateInDays As Integer = m_StaffTrainingType.DueDateInDays
    'parent ViewModel here given for UI navigation purposes...
    Private m_ParentViewModel As ViewModelBase = Nothing
#End Region

#Region "   Public Properties"
    Public Property Description() As String
        Get
            Return m_StaffTrainingType.Description
        End Get
        Set(value As String)
            m_StaffTrainingType.Description = value
            PageIsDirty = True
            RaisePropertyChanged("Description")
        End Set
    End Property

    Public Property DueDateInDays() As Integer
        Get
            Return m_StaffTrainingType.DueDateInDays
        End Get
        Set(value As Integer)
            m_StaffTrainingType.DueDateInDays = value
            PageIsDirty = True
            RaisePropertyChanged("DueDateInDays")
        End Set
    End Property

    Public Property IsActive() As Boolean
        Get
            Return m_StaffTrainingType.IsActive
        End Get
        Set(value As Boolean)
            m_StaffTrainingType.IsActive = value
            PageIsDirty = True
            RaisePropertyChanged("IsActive")
        End Set
    End Property

    Public Property IsContinuingEducation() As Boolean
        Get
            Return m_StaffTrainingType.IsContinuingEducation
        End Get
        Set(value As Boolean)
            m_StaffTrainingType.IsContinuingEducation = value
            PageIsDirty = True
            RaisePropertyChanged("IsContinuingEducation")
        End Set
    End Property

    Public ReadOnly Property ID() As Integer
        Get
            Return m_StaffTrainingType.ID
        End Get
    End Property

    Public ReadOnly Property HasDueDateInDaysChanged As Boolean
        Get
            ' Compares against the construction-time snapshot only. Setting 30 and then back to
            ' the original value gives False again, while PageIsDirty stays True.
            Return Not m_originalDueDateInDays = m_StaffTrainingType.DueDateInDays
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            ' Mirrors Description. Its setter raises only "Description", so no notification is
            ' raised for "Name".
            Return Description
        End Get
    End Property

    Public Property ParentViewModel() As ViewModelBase
        Get
            Return m_ParentViewModel
        End Get
        Set(value As ViewModelBase)
            m_ParentViewModel = value
        End Set
    End Property
#End Region

#Region "   Constructor"
    Public Sub New()
        MyBase.New()
        ' Replaces the instance from the field initializer. m_originalDueDateInDays still holds
        ' the value read from that first instance.
        m_StaffTrainingType = New Model.StaffTrainingType
        ' Set after any setters could run, so a freshly built view model starts clean.
        PageIsDirty = False
        Me.RaisePropertyChanged()
    End Sub

    Public Sub New(ByRef passedStaffTrainingType As Model.StaffTrainingType)
        MyBase.New()
        ' Keeps the caller's instance rather than a copy, so edits through this view model change
        ' that shared object.
        m_StaffTrainingType = passedStaffTrainingType
        ' use this instead of private variables so the value isn't overwritten if the object is updated
        m_originalDueDateInDays = passedStaffTrainingType.DueDateInDays

        PageIsDirty = False
        Me.RaisePropertyChanged()
    End Sub

#End Region

#Region "   Commands"
    Public ReadOnly Property SaveCommand() As System.Windows.Input.ICommand
        Get
            ' A new RelayCommand is built on every get. The command parameter is ignored.
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    Private Sub OnSave(ByVal commandParameter As Object)
        Save()
    End Sub
#End Region

#Region "    Public Methods and Functions"
    Public Sub Save()
        ' Neither PageIsDirty nor the DueDateInDays snapshot is reset here.
        m_StaffTrainingType.Save()
    End Sub

    Public Shared Function GetAllStaffTrainingTypes() As Framework.ThreadSafeObservableCollection(Of StaffTrainingTypeVM)
        Dim allStaffTrainingTypes As IList(Of Model.StaffTrainingType) = Model.StaffTrainingType.GetAllStaffTrainingTypes()
        Dim StaffTrainingTypesVM As New Framework.ThreadSafeObservableCollection(Of StaffTrainingTypeVM)
        For Each StaffTrainingType As Model.StaffTrainingType In allStaffTrainingTypes
            ' Produces one view model per model, in the order the model list returns them.
            StaffTrainingTypesVM.Add(New StaffTrainingTypeVM(StaffTrainingType))
        Next
        Return StaffTrainingTypesVM
    End Function

    Public Shared Function GetStaffTrainingTypeByID(ByVal StaffTrainingTypeID As Integer) As StaffTrainingTypeVM
        Dim StaffTrainingType As Model.StaffTrainingType = Model.StaffTrainingType.GetStaffTrainingTypeByID(StaffTrainingTypeID)
        ' An ID of 0 also counts as not found, so the caller gets Nothing instead of an unsaved
        ' record.
        If StaffTrainingType Is Nothing OrElse StaffTrainingType.ID = 0 Then
            Return Nothing
        Else
            Return New StaffTrainingTypeVM(StaffTrainingType)
        End If
    End Function

#End Region

End Class
