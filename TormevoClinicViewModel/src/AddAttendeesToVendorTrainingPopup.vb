Imports System.Collections.ObjectModel

''' <summary>
''' Popup that adds vendor representatives as attendees of a vendor training event.
''' </summary>
Public Class AddAttendeesToVendorTrainingPopup
    Inherits ViewModelBase

    Private m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Private m_StaffEventID As Integer
    Private m_Vendor As Model.Vendor
    Private m_AuthorizationStep As VendorAuthorizationStep
    Private m_Representatives As List(Of ConditionalListItem(Of Model.VendorRepresentative))

    ''' <summary>
    ''' The vendor's representatives, those already attending the training event ticked. Given an
    ''' authorization step (signing up for training), saving finishes that step.
    ''' </summary>
    Public Sub New(ByVal StaffEventID As Integer, ByVal Vendor As Model.Vendor, ByVal AuthorizationStep As VendorAuthorizationStep)
        m_StaffEventID = StaffEventID
        m_Vendor = Vendor
        m_AuthorizationStep = AuthorizationStep
        Dim trainingEvent As Model.StaffEvent = Model.StaffEvent.GetTrainingEvent(StaffEventID)
        Dim attendingIDs As List(Of Integer) = If(trainingEvent?.VendorRepresentatives, New List(Of Model.VendorRepresentative)).Select(Function(_R) _R.ID).ToList()
        Dim vendorID As Integer = If(Vendor Is Nothing, 0, Vendor.ID)
        m_Representatives = Model.DataServicesFactory.GetVendorDataservice().GetAllRepresentatives().
            Where(Function(_R) _R.VendorToVendorRepresentatives IsNot Nothing AndAlso _R.VendorToVendorRepresentatives.Any(Function(_L) _L.VendorID = vendorID)).
            Select(Function(_R) New ConditionalListItem(Of Model.VendorRepresentative) With {.ItemValue = _R, .Name = String.Concat(_R.FirstName, " ", _R.LastName).Trim(),
                                                                                               .Apply = attendingIDs.Contains(_R.ID)}).ToList()
    End Sub

    ''' <summary>The vendor's representatives; ticked ones attend the training.</summary>
    Public ReadOnly Property Representatives As List(Of ConditionalListItem(Of Model.VendorRepresentative))
        Get
            Return m_Representatives
        End Get
    End Property

    Public ReadOnly Property BPSaveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave, Function(x) m_Vendor IsNot Nothing)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' Registers the vendor for the training event with the ticked representatives as its
    ''' attendees, then finishes the vendor's sign-up step when there is one, and goes back.
    ''' </summary>
    Private Sub OnSave(ByVal Param As Object)
        ClearValidationErrors("Representatives")
        If Not m_Representatives.Any(Function(_R) _R.Apply) Then
            AddValidationError("Representatives", "Select at least one representative.")
            IsValidationErrorSummaryVisible = True
            Return
        End If
        Dim trainingEvent As Model.StaffEvent = Model.StaffEvent.GetTrainingEvent(m_StaffEventID)
        Dim vendorRepIDs As List(Of Integer) = m_Representatives.Select(Function(_R) _R.Value.ID).ToList()
        Dim others = If(trainingEvent.VendorRepresentatives, New List(Of Model.VendorRepresentative)).Where(Function(_R) Not vendorRepIDs.Contains(_R.ID))
        trainingEvent.VendorRepresentatives = others.Concat(m_Representatives.Where(Function(_R) _R.Apply).Select(Function(_R) _R.Value)).ToList()
        Model.AppointmentModule.AddOrUpdateStaffEvent(trainingEvent)

        Dim registration As Model.VendorTrainingEventHistory = If(trainingEvent.VendorTrainingEventHistories, New List(Of Model.VendorTrainingEventHistory)).
            FirstOrDefault(Function(_H) _H.VendorID = m_Vendor.ID)
        If registration Is Nothing Then registration = New Model.VendorTrainingEventHistory With {.VendorID = m_Vendor.ID, .StaffEventID = m_StaffEventID}
        registration.Registered = True
        registration.ID = Model.VendorTrainingEventHistory.AddOrUpdateVendorTrainingEventHistory(registration)

        If m_AuthorizationStep IsNot Nothing Then
            Model.VendorAuthorization.UpdateVendorAuthorizationStep(m_AuthorizationStep.VendorAuthorizationID, Model.VendorAuthorization.SystemVendorAuthorizationSteps.SignUpForTraining, String.Empty)
        End If
        PageIsDirty = False
        ShowPopup = False
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub

    Private Sub OnCancel(ByVal Param As Object)
        ShowPopup = False
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub
End Class
