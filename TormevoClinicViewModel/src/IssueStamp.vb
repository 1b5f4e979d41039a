' Drives the Issue Stamp step. The constructor loads the current vendor's WIC ID history and
' attaches the creating user to each entry. WicId collects the entered stamp, and the save command
' validates it before recording it. OnOK checks in turn that a value is present, that no other
' vendor holds it, and that it has 4 or 5 characters once every "V" is removed. It then either
' asks for confirmation when the value differs from OldStamp or calls OnOKConfirm directly.
' OnOKConfirm marks the step done, adds the ID to the current vendor, starts a background EBT
' update and publishes navigation to VendorAuthorization.
Imports System.Windows.Input

Imports Tormevo.Model
Imports Tormevo.Model.Lookup
Imports Microsoft.Practices.Composite.Events
Imports Microsoft.Practices.Composite.Presentation.Commands


''' <summary>
''' Represents a VM for controls on the Issue Stamp authorization step.
''' </summary>
Public Class IssueStamp
    Inherits ViewModelBase

    Public Sub New()
        MyBase.New
        Me.HelpLink = Help.Issue_Stamp
        ' VendorShell.CurrentVendor must be set before construction. Each history entry's
        ' CreatedByAppUser is then filled by looking up its CreatedByAppUserID, one entry at a
        ' time.
        Me.m_VendorStampHistory = DataServicesFactory.GetVendorDataservice.GetVendorWicIdHistory(VendorShell.CurrentVendor.ID, Nothing, Nothing)
        For Each VendorWICIdHistory As VendorWICIdHistory In m_VendorStampHistory
            VendorWICIdHistory.CreatedByAppUser = AppUser.GetUser(VendorWICIdHistory.CreatedByAppUserID)
        Next
    End Sub


#Region "Events"
    ''' <summary>
    ''' Event to tell the View that the OK button has been pressed
    ''' </summary>
    Public Event OKButtonPressed()

#End Region

    Private m_WicId As String
    Public Property WicId() As String
        Get
            Return Me.m_WicId
        End Get
        Set(value As String)
            ' Every "V" is removed, not just a leading one, and Replace is case-sensitive, so
            ' "V1234" is stored as "1234". The page is marked dirty on any assignment, even when
            ' the value is unchanged.
            Me.m_WicId = value
            Me.PageIsDirty = True

            If Not IsNothing(Me.m_WicId) Then
                Me.m_WicId = Me.m_WicId.Replace("V", "")
            End If

            RaisePropertyChanged("WicId")

            ' OldStamp is captured only while it is still Nothing, normally on the first
            ' assignment, and it keeps the raw value with any "V". OnOK strips it before
            ' comparing, so "V1234" against a later "1234" counts as unchanged and skips the
            ' prompt.
            If IsNothing(OldStamp) Then
                OldStamp = value
            End If

        End Set
    End Property


    Private m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value

            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    Private m_OldStamp As String
    Public Property OldStamp As String
        Get
            Return m_OldStamp
        End Get
        Set(ByVal value As String)
            m_OldStamp = value

            RaisePropertyChanged("OldStamp")
        End Set
    End Property

    Private m_VendorStampHistory As List(Of VendorWICIdHistory)
    Public Property VendorStampHistory As List(Of VendorWICIdHistory)
        Get
            Return m_VendorStampHistory
        End Get
        Set(ByVal value As List(Of VendorWICIdHistory))
            m_VendorStampHistory = value
        End Set
    End Property

#Region "Commands"

    ''' <summary>
    ''' A new command is built on every read. It runs OnOK, which holds the validation and save
    ''' path.
    ''' </summary>
    Public ReadOnly Property BPSaveCommand() As ICommand
        Get
            Return New DelegateCommand(Of Object)(AddressOf Me.OnOK)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New DelegateCommand(Of String)(AddressOf Me.OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' Leaves the page through back navigation without saving or clearing PageIsDirty.
    ''' </summary>
    Private Sub OnCancel(ByVal param As Object)
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' Set by whoever opens this view model. When it is Nothing, OnOKConfirm still adds the stamp
    ''' but skips the step update and the nav panel flag.
    ''' </summary>
    Public Property AuthorizationStep As VendorAuthorizationStep

#End Region
    Private Sub OnOK(ByVal param As Object)
        ' Only WicId errors are cleared, and each failed check returns at once, so the summary
        ' shows one WicId error at a time.
        Me.IsValidationErrorSummaryVisible = False
        Me.ClearValidationErrors("WicId")
        If String.IsNullOrWhiteSpace(WicId) Then
            Me.AddValidationError("WicId", StringTable.VendorAuthorization.ValidationErrorMessages.WICIDRequired, MessageType.Erratum)
            Me.IsValidationErrorSummaryVisible = True
            Return
        End If
        Dim WicIdValidated As String = If(WicId.IsNotEmpty(), WicId.Replace("V", ""), String.Empty)
        ' The lookup and all later checks use the stripped value. An ID already recorded for this
        ' same vendor passes; only one held by another vendor is rejected.
        Dim existingVendorWicIdHistory As VendorWICIdHistory = Model.DataServicesFactory.GetVendorDataservice.GetVendorWicIdHistoryByWicID(WicIdValidated)

        If existingVendorWicIdHistory IsNot Nothing AndAlso existingVendorWicIdHistory.VendorID <> VendorShell.CurrentVendor.ID Then
            Me.AddValidationError("WicId", StringTable.VendorAuthorization.ValidationErrorMessages.WICIDExist, MessageType.Erratum)
            Me.IsValidationErrorSummaryVisible = True
            Return
        End If
        ' Length is measured after stripping, so "V123" fails with 3 characters while "V12345"
        ' passes with 5.
        If WicIdValidated.Length() < 4 OrElse WicIdValidated.Length() > 5 Then
            Me.AddValidationError("WicId", StringTable.VendorAuthorization.ValidationErrorMessages.WICIDLength, MessageType.Erratum)
            Me.IsValidationErrorSummaryVisible = True
            Return
        End If

        ' A changed stamp needs confirmation: ShowMessageBox calls OnOKConfirm with the pressed
        ' button. With no previous stamp or an unchanged one, OnOKConfirm is called directly with
        ' an Ok result.
        If Not String.IsNullOrWhiteSpace(m_OldStamp) AndAlso Not m_OldStamp.Replace("V", "") = WicIdValidated Then

            Me.ShowMessageBox(StringTable.VendorAuthorization.PromptMessages.SureToChangeStamp, "Confirmation", MessageBoxButton.OkCancel, MessageBoxImage.Information, AddressOf OnOKConfirm, False)
        Else
            OnOKConfirm(New MessageBoxButtonPressedEventArgs(MessageBoxResult.Ok))
            Return
        End If
    End Sub
    Private Sub OnOKConfirm(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Cancel Then
            Return
        End If

        If AuthorizationStep IsNot Nothing Then
            ' Item1 of the returned tuple decides whether the navigation panel is reloaded on the
            ' next navigation.
            VendorNavigationManager.Current.ReloadNavPanel = Model.VendorAuthorization.UpdateVendorAuthorizationStep(AuthorizationStep.VendorAuthorizationID, Model.VendorAuthorization.SystemVendorAuthorizationSteps.IssueStamp, Nothing).Item1
        End If

        ' Drops one leading "V" if present. m_WicId cannot be blank here, because OnOK rejects
        ' blank input before reaching this method.
        If m_WicId.Length > 1 AndAlso (m_WicId.Substring(0, 1) = "V") Then
            m_WicId = m_WicId.Substring(1)
        End If
        ' The vendor is refreshed after the ID is added. The EBT update reads
        ' VendorShell.CurrentVendor.ID only when its task runs.
        VendorShell.CurrentVendor.AddNewWicId(m_WicId)
        VendorShell.RefreshVendor()
        Me.UpdateVendorInEBTAsynchronously()
        Dim statusMessageEventArgs As New Events.StatusMessageEventArgs(StringTable.VendorAuthorization.InformationalMessages.IssueStampSuccess, Events.StatusMessageTypeEnum.Informational)
        EventAggregatorservice.EventService.GetEvent(Of Events.ShowStatusMessageBoxEvent).Publish(statusMessageEventArgs)
        EventAggregatorservice.EventService.GetEvent(Of Events.VendorServicesNavigateEvent).Publish("VendorAuthorization")
        Me.PageIsDirty = False
    End Sub

    ''' <summary>
    ''' The task is started and not kept, so this method returns at once and does not wait for or
    ''' observe the EBT call's outcome. IsDisconnected is the inverse of the proxy's Online flag at
    ''' the time the task runs.
    ''' </summary>
    Private Sub UpdateVendorInEBTAsynchronously()

        ' Update the vendor in EBT
        ' Fire and forget
        Task.Factory.StartNew(Sub()
                                  Dim updateVendorRequest As EBTUpdateVendorRequest = New EBTUpdateVendorRequest() With {
                                       .VendorID = VendorShell.CurrentVendor.ID,
                                       .IsDisconnected = Not ProxyService.DisconnectedParameters.Online
                                  }

                                  DataServicesFactory.GetVendorDataservice.CreateOrUpdateVendorInEBT(updateVendorRequest)
                              End Sub)
    End Sub
End Class
