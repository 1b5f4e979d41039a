Imports System.Collections.ObjectModel

''' <summary>
''' Details of a staff training event opened from the vendor training calendar: a staff event of
''' one staff training type, with the roles that owe that training.
''' </summary>
Public Class StaffTrainingEventDetails
    Inherits StaffEventDetails

    Private m_Calendar As VendorTrainingMasterCalendarVM
    Private m_AssociatedRoles As List(Of StaffTrainingEventRole)

    ''' <summary>The meeting's training event at the clinics; a new one is of the training type given.</summary>
    Public Sub New(ByVal Calendar As VendorTrainingMasterCalendarVM, ByVal Meeting As Meeting, ByVal ClinicIDs As List(Of Integer), Optional ByVal StaffTrainingTypeID As Integer = 0)
        MyBase.New(Meeting, ClinicIDs)
        m_Calendar = Calendar
        If StaffEvent.ID = 0 AndAlso StaffTrainingTypeID > 0 Then StaffEvent.StaffTrainingTypeID = StaffTrainingTypeID
        m_AssociatedRoles = Model.AppRoletoStaffTrainingType.GetAllAppRoletoStaffTrainingTypesByStaffTrainingTypeID(StaffEvent.StaffTrainingTypeID).
            Select(Function(_Link) New StaffTrainingEventRole(_Link)).ToList()
        PageIsDirty = False
    End Sub

    ''' <summary>The roles linked to the event's training type; checked ones are the roles it trains.</summary>
    Public ReadOnly Property AssociatedRoles As List(Of StaffTrainingEventRole)
        Get
            Return m_AssociatedRoles
        End Get
    End Property

    ''' <summary>Also needs a training type.</summary>
    Public Overrides Sub DoPreSaveValidation()
        MyBase.DoPreSaveValidation()
        ClearValidationErrors("StaffTrainingTypeID")
        If StaffEvent.StaffTrainingTypeID <= 0 Then AddValidationError("StaffTrainingTypeID", "Select a staff training type.")
    End Sub

End Class

''' <summary>A role linked to a staff training type, ticked when the training event is for it.</summary>
Public Class StaffTrainingEventRole
    Inherits ViewModelBase

    Private m_IsChecked As Boolean

    Public Sub New(Link As Model.AppRoletoStaffTrainingType)
        Model = Link
    End Sub

    Public ReadOnly Property Model As Model.AppRoletoStaffTrainingType

    Public Property IsChecked As Boolean
        Get
            Return m_IsChecked
        End Get
        Set(value As Boolean)
            m_IsChecked = value
            RaisePropertyChanged("IsChecked")
        End Set
    End Property
End Class
