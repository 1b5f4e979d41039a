Imports Microsoft.Practices.Composite.Presentation.Events

#Region "Vendor Namespace"

Namespace Events.Vendor


    ''' <summary>
    ''' Used to trigger a navigation event.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class VendorNavigateEvent
        Inherits CompositePresentationEvent(Of NavigationPayload)

    End Class

    ''' <summary>
    ''' Used to propagate current vendor updates. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CurrentVendorChangedEvent
        Inherits CompositePresentationEvent(Of Tormevo.Model.Vendor)

    End Class

    ''' <summary>
    ''' Used to show/hide vendor service header
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ShowVendorHeaderEvent
        Inherits CompositePresentationEvent(Of Boolean)

    End Class

End Namespace


#End Region

#Region "ParticipantServices Namespace"

Namespace Events.ParticipantServices
    ''' <summary>
    ''' Used to trigger a navigation event.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ParticipantFolderNavigateEvent
        Inherits CompositePresentationEvent(Of NavigationPayload)

    End Class

    ''' <summary>
    ''' Used to indicate whether there navigate back event has been requested
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ParticipantFolderNavigateBackEvent
        Inherits CompositePresentationEvent(Of Boolean)

    End Class
    ''' <summary>
    ''' Used to indicate whether there navigate forward event has been requested
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ParticipantFolderNavigateForwardEvent
        Inherits CompositePresentationEvent(Of Boolean)

    End Class

    ''' <summary>
    ''' Used to indicate whether there save event has been requested
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ParticipantFolderSaveEvent
        Inherits CompositePresentationEvent(Of String)

    End Class

    ''' <summary>
    ''' Used to add new links linkes to menu in a currently selected menu
    ''' </summary>
    ''' <remarks></remarks>
    Public Class AddParticipantFolderNavigationLinkEvent
        Inherits CompositePresentationEvent(Of AddMenuEventArgs)

    End Class

    ''' <summary>
    ''' Used to indicate whether the family page is visible
    ''' </summary>
    ''' <remarks></remarks>
    Public Class FamilyPageIsVisibleEvent
        Inherits CompositePresentationEvent(Of Boolean)

    End Class

    ''' <summary>
    ''' The payload is a String, published unchanged to every subscriber.
    ''' </summary>
    Public Class ReferralMapChangedEvent
        Inherits CompositePresentationEvent(Of String)

    End Class

End Namespace
#End Region

Namespace Events

#Region "Navigation Events"

    ''' <summary>
    ''' Used to trigger a navigation event.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class NavigateEvent
        Inherits CompositePresentationEvent(Of NavigationPayload)

    End Class

    ''' <summary>
    ''' Used to indicate whether there navigate back event has been requested
    ''' </summary>
    ''' <remarks></remarks>
    Public Class NavigateBackEvent
        Inherits CompositePresentationEvent(Of Boolean)

    End Class
    ''' <summary>
    ''' Used to indicate whether there navigate forward event has been requested
    ''' </summary>
    ''' <remarks></remarks>
    Public Class NavigateForwardEvent
        Inherits CompositePresentationEvent(Of Boolean)

    End Class

#End Region

#Region "Validation Events"
    ''' <summary>
    ''' Used to indicate that a errors have been added/removed from vm
    ''' </summary>
    ''' <remarks></remarks>
    Public Class VMErrorListChangedEvent
        Inherits CompositePresentationEvent(Of ViewModelBase)

    End Class

#End Region

#Region "Plain Jain Events"
    ''' <summary>
    ''' Prism looks up each event by its class through the event aggregator, so renaming or moving a
    ''' class breaks every publisher and subscriber of that event. By default, subscribers are held
    ''' by weak reference and run on the publisher's thread. A handler that must survive garbage
    ''' collection, or must touch the UI from a background publisher, has to ask for that when it
    ''' subscribes.
    ''' </summary>
    Public Class PageLoading
        Inherits CompositePresentationEvent(Of Boolean)

    End Class

    ''' <summary>
    ''' The payload is a Boolean flag. This class and LoginSuccessfullHandledProceed are separate
    ''' channels, so a subscriber to one does not hear the other.
    ''' </summary>
    Public Class LoginSuccessfull
        Inherits CompositePresentationEvent(Of Boolean)

    End Class

    Public Class LoginSuccessfullHandledProceed
        Inherits CompositePresentationEvent(Of Boolean)

    End Class

#End Region

#Region "Add Links Events"

    ''' <summary>
    ''' Used to add new links linkes to menu in homepage
    ''' </summary>
    ''' <remarks></remarks>
    Public Class AddMenuEvent
        Inherits CompositePresentationEvent(Of AddMenuEventArgs)

    End Class
    ''' <summary>
    ''' Used to add new sub menu in a currently selected menu
    ''' </summary>
    ''' <remarks></remarks>
    Public Class AddSubmenuEvent
        Inherits CompositePresentationEvent(Of AddMenuEventArgs)

    End Class

    ''' <summary>
    ''' One payload type is shared by AddMenuEvent, AddSubmenuEvent, AddNavigationLinkEvent and
    ''' AddParticipantFolderNavigationLinkEvent. A change to it affects every one of those menus.
    ''' </summary>
    Public Class AddMenuEventArgs
        Inherits EventArgs

        Private m_Header As String
        Private m_NavigationTarget As String

        ''' <summary>
        ''' Header and NavigationTarget stay Nothing until they are set, so set both before
        ''' publishing.
        ''' </summary>
        Public Sub New()
            ' Leave empty
        End Sub

        Public Sub New(Header As String, NavigationTarget As String)
            Me.m_Header = Header
            Me.m_NavigationTarget = NavigationTarget
        End Sub

        ''' <summary>
        ''' Changing this after publishing also changes what subscribers see, because they receive
        ''' the same instance.
        ''' </summary>
        Public Property Header() As String
            Get
                Return Me.m_Header
            End Get
            Set(value As String)
                Me.m_Header = value
            End Set
        End Property

        Public Property NavigationTarget() As String
            Get
                Return Me.m_NavigationTarget
            End Get
            Set(value As String)
                Me.m_NavigationTarget = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Used to Clear the navigation bar
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ClearNavigationEvent
        Inherits CompositePresentationEvent(Of Object)
    End Class


#End Region

#Region "Show Navigation Bar Events"

    ''' <summary>
    ''' Used to add new links linkes to the Participant Menu Group
    ''' </summary>
    ''' <remarks></remarks>
    Public Class AddNavigationLinkEvent
        Inherits CompositePresentationEvent(Of AddMenuEventArgs)

    End Class

    ''' <summary>
    ''' Used to Show a NavigationBar based on the ShowNavigationBarEventArgs Payload Type
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ShowNavigationBarEvent
        Inherits CompositePresentationEvent(Of ShowNavigationBarEventArgs)

    End Class

    ''' <summary>
    ''' Used to provide the NavigationBarTypeEnum to Show/Hide the NavigationBar
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ShowNavigationBarEventArgs
        Inherits EventArgs

        Private m_NavigationBarType As NavigationBarTypeEnum

        ''' <summary>
        ''' The only constructor requires a bar type, so every payload names one.
        ''' </summary>
        Public Sub New(navBarType As NavigationBarTypeEnum)
            Me.m_NavigationBarType = navBarType
        End Sub

        Public Property NavigationBarType() As NavigationBarTypeEnum
            Get
                Return Me.m_NavigationBarType
            End Get
            Set(value As NavigationBarTypeEnum)
                Me.m_NavigationBarType = value
            End Set
        End Property

    End Class

#End Region

#Region "Add Page Info Events"


    ''' <summary>
    ''' Used to set the Page Name
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SetPageNameEvent
        Inherits CompositePresentationEvent(Of String)

    End Class

    ''' <summary>
    ''' Used to set the Page Title
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SetPageTitleEvent
        Inherits CompositePresentationEvent(Of String)

    End Class
    ''' <summary>
    ''' Used to set the Page Id
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SetPageIdEvent
        Inherits CompositePresentationEvent(Of String)

    End Class

#End Region

#Region "Login User Name Event"

    ''' <summary>
    ''' Used to set the logged in user name
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SetLoggedinUserNameEvent
        Inherits CompositePresentationEvent(Of String)

    End Class

#End Region

#Region "Selected Location Event"

    ''' <summary>
    ''' Used to set the selected location
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SetSelectedLocationNameEvent
        Inherits CompositePresentationEvent(Of String)

    End Class

#End Region

#Region "VM Save Event"

    ''' <summary>
    ''' Used to indicate that a VM save has been successful
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SaveSuccessfull
        Inherits CompositePresentationEvent(Of String)

    End Class

    ''' <summary>
    ''' Used to set the navigation mode on/off
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SetNavigationMode
        Inherits CompositePresentationEvent(Of NavigationModes)
    End Class
    ''' <summary>
    ''' Used to set the navigation mode using keyboard on/off
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SetNavigationModeNext
        Inherits CompositePresentationEvent(Of Boolean)
    End Class

    ''' <summary>
    ''' Used to Remove hot keys
    ''' </summary>
    ''' <remarks></remarks>
    Public Class RemoveHotkeys
        Inherits CompositePresentationEvent(Of Boolean)
    End Class

    ''' <summary>
    ''' Used to update the adorner with the proper key
    ''' </summary>
    ''' <remarks></remarks>
    Public Class UpdateAdorner
        Inherits CompositePresentationEvent(Of String)
    End Class

    ''' <summary>
    ''' Used to show hot keys
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ShowHotkeys
        Inherits CompositePresentationEvent(Of List(Of System.Windows.Input.Key))
    End Class
#End Region

#Region "Update Error summary"

    ''' <summary>
    ''' Updates the errors count in footer
    ''' </summary>
    ''' <remarks></remarks>
    Public Class UpdateErrorsCountInFooter
        Inherits CompositePresentationEvent(Of Boolean)

    End Class

    ''' <summary>
    ''' Used to relay the error summary control's data context in participant services page
    ''' </summary>
    ''' <remarks></remarks>
    Public Class RelayErrorSummaryDataContext
        Inherits CompositePresentationEvent(Of ViewModelBase)
    End Class

#End Region

#Region "Family Banner Events"
    ''' <summary>
    ''' Used to update the dirty indicator 
    ''' </summary>
    ''' <remarks></remarks>
    Public Class UpdateFamilyHeaderDirtyIndicator
        Inherits CompositePresentationEvent(Of List(Of NavigationObject))
    End Class

    ''' <summary>
    ''' Used to set the Is Dirty flat in selected Participant Services page always to false
    ''' </summary>
    ''' <remarks></remarks>
    Public Class UpdateSelectedParticipantDirtyIndicator
        Inherits CompositePresentationEvent(Of Boolean)
    End Class

    ''' <summary>
    ''' Used to set the Is Dirty flat on Family members always to false
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SetDirtyIndicatorOnFamilyMember
        Inherits CompositePresentationEvent(Of Integer)
    End Class
#End Region

#Region "Page Management Events"

    ''' <summary>
    ''' The payload is a String. Nothing here constrains its format.
    ''' </summary>
    Public Class SetContentPageImageResourceEvent
        Inherits CompositePresentationEvent(Of String)
    End Class

    ''' <summary>
    ''' The payload is a single Boolean, sent to every subscriber.
    ''' </summary>
    Public Class SetContentPageIsDirtyEvent
        Inherits CompositePresentationEvent(Of Boolean)
    End Class

#End Region

#Region "Status Messages"

    ''' <summary>
    ''' Shows the status message popup box with the message
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ShowStatusMessageBoxEvent
        Inherits CompositePresentationEvent(Of StatusMessageEventArgs)

    End Class

    ''' <summary>
    ''' This is the payload of ShowStatusMessageBoxEvent. Subscribers receive this same instance, so
    ''' changing its properties after publishing changes what they see.
    ''' </summary>
    Public Class StatusMessageEventArgs
        Inherits EventArgs

        Private m_Message As String
        Private m_StatusMessageType As StatusMessageTypeEnum

        ''' <summary>
        ''' This is stamped once, by either constructor, from TormevoDateTime.Now, and it is
        ''' never updated. Editing Message or StatusMessageType afterwards keeps the original time.
        ''' </summary>
        Private m_MessageCreatedTime As DateTime = Tormevo.Model.TormevoDateTime.Now

        Public Sub New()
            ' Leave empty
        End Sub

        ''' <summary>
        ''' Fields not set here keep their defaults. A message built with the parameterless
        ''' constructor has Message set to Nothing and StatusMessageType set to the enum's zero
        ''' value.
        ''' </summary>
        Public Sub New(Message As String, StatusMessageType As StatusMessageTypeEnum)
            Me.m_Message = Message
            Me.m_StatusMessageType = StatusMessageType
        End Sub

        Public ReadOnly Property MessageCreatedTime() As DateTime
            Get
                Return m_MessageCreatedTime
            End Get
        End Property

        ''' <summary>
        ''' This can be set after construction without moving MessageCreatedTime.
        ''' </summary>
        Public Property Message() As String
            Get
                Return Me.m_Message
            End Get
            Set(value As String)
                Me.m_Message = value
            End Set
        End Property

        Public Property StatusMessageType() As StatusMessageTypeEnum
            Get
                Return Me.m_StatusMessageType
            End Get
            Set(ByVal value As StatusMessageTypeEnum)
                Me.m_StatusMessageType = value
            End Set
        End Property

    End Class

#End Region

#Region "Clear Status History Event"

    ''' <summary>
    ''' Used to clear the status message history
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ClearStatusMessageBoxHistoryEvent
        Inherits CompositePresentationEvent(Of Object)

    End Class

#End Region

#Region "Navigation Manager Events"

    ''' <summary>
    ''' The Integer payload events below carry a plain number, and the Object payload events accept
    ''' any value or Nothing. Nothing in these types limits what a publisher sends.
    ''' </summary>
    Public Class InitializeNavigationManager
        Inherits CompositePresentationEvent(Of Boolean)
    End Class

    Public Class ApplicationTimeOutNavigateEvent
        Inherits CompositePresentationEvent(Of NavMgrNavigationPayload)

    End Class

    Public Class NavigationManagerNavigateEvent
        Inherits CompositePresentationEvent(Of NavMgrNavigationPayload)

    End Class
    ''' <summary>
    ''' The payload is an Integer. Nothing in this type limits its range.
    ''' </summary>
    Public Class NavigationManagerNavigateByIDEvent
        Inherits CompositePresentationEvent(Of Integer)

    End Class
    Public Class NavigationManagerNavigateBackEvent
        Inherits CompositePresentationEvent(Of Object)

    End Class
    Public Class NavigationManagerNavigateForwardEvent
        Inherits CompositePresentationEvent(Of Object)

    End Class
    Public Class NavigationManagerResumeNavigateEvent
        Inherits CompositePresentationEvent(Of Object)

    End Class
    Public Class NavigationManagerNavigateAndForwardBackEvent
        Inherits CompositePresentationEvent(Of NavMgrNavigationPayload)

    End Class
    Public Class ParticipantServicesNavigateEvent
        Inherits CompositePresentationEvent(Of NavMgrNavigationPayload)

    End Class
    Public Class VendorServicesNavigateEvent
        Inherits CompositePresentationEvent(Of NavMgrNavigationPayload)

    End Class

    Public Class ParticipantServicesNavigateByIDEvent
        Inherits CompositePresentationEvent(Of Integer)

    End Class
    Public Class VendorServicesNavigateByIDEvent
        Inherits CompositePresentationEvent(Of Integer)

    End Class

    Public Class ParticipantServicesNavigateAndForwardBackEvent
        Inherits CompositePresentationEvent(Of NavMgrNavigationPayload)

    End Class
    Public Class VendorServicesNavigateAndForwardBackEvent
        Inherits CompositePresentationEvent(Of NavMgrNavigationPayload)

    End Class

    Public Class NavigationManagerFloatingWindowEvent
        Inherits CompositePresentationEvent(Of FloatingWindowWrapper)

    End Class

    ''' <summary>
    ''' The payload is a String, while the event that opens a window carries a
    ''' FloatingWindowWrapper.
    ''' </summary>
    Public Class NavigationManagerFloatingWindowCloseEvent
        Inherits CompositePresentationEvent(Of String)

    End Class

    ''' <summary>
    ''' The ViewModel property is optional. The String conversion below leaves it Nothing.
    ''' </summary>
    Public Class NavMgrNavigationPayload
        Public Property View As String
        Public Property ViewModel As ViewModelBase
        ''' <summary>
        ''' A payload that never sets this carries False.
        ''' </summary>
        Public Property IgnoreDirtyPageMessage As Boolean = False

        ''' <summary>The payload that opens the risk contact view.</summary>
        Public Shared ReadOnly Property RiskContactView As NavMgrNavigationPayload
            Get
                Return "RiskContactView"
            End Get
        End Property

        ''' <summary>
        ''' Publishing a bare view name converts it here. ViewModel becomes Nothing and
        ''' IgnoreDirtyPageMessage keeps its False default, so use the object form when either one
        ''' must be set.
        ''' </summary>
        Public Shared Widening Operator CType(Value As String) As NavMgrNavigationPayload
            Return New NavMgrNavigationPayload() With {.View = Value, .ViewModel = Nothing}
        End Operator
    End Class
#End Region

#Region "Current Family Update"

    ''' <summary>
    ''' The payload is a Family. UpdateFamilyBannerEvent, by contrast, takes a FamilyBannerPayload.
    ''' </summary>
    Public Class UpdateCurrentFamilyEvent
        Inherits CompositePresentationEvent(Of Tormevo.Model.Family)

    End Class

    ''' <summary>
    ''' The payload is an Individual, not a Family.
    ''' </summary>
    Public Class NewFamilyEvent
        Inherits CompositePresentationEvent(Of Tormevo.Model.Individual)

    End Class

#End Region

#Region "Get a new token from Phalcon URL"

    Public Class SetPhalconURLDataEvent
        Inherits CompositePresentationEvent(Of PhalconURLParser)

    End Class

#End Region


#Region "RefreshOrders"
    Public Class ParticipantServicesRefreshCurrentPage
        Inherits CompositePresentationEvent(Of Object)

    End Class
#End Region

#Region "Current Applicant Update"
    Public Class UpdateCurrentApplicantEvent
        Inherits CompositePresentationEvent(Of Tormevo.Model.Individual)
    End Class
#End Region


#Region "Navigation Banner Update"

    ''' <summary>
    ''' Publishers may pass a Family or an Individual here, because FamilyBannerPayload converts
    ''' from both.
    ''' </summary>
    Public Class UpdateFamilyBannerEvent
        Inherits CompositePresentationEvent(Of FamilyBannerPayload)

    End Class

    Public Class UpdateFamilyBannerFoodIssuanceStatusEvent
        Inherits CompositePresentationEvent(Of Integer)

    End Class

    Public Class UpdateFamilyBannerSelectedIndividualLinksEvent
        Inherits CompositePresentationEvent(Of Object)

    End Class

    Public Class UpdateFamilyBannerFamilyDataEvent
        Inherits CompositePresentationEvent(Of Object)

    End Class

    Public Class UpdateFamilyBannerSelectedMemberDataEvent
        Inherits CompositePresentationEvent(Of Object)

    End Class

    ''' <summary>
    ''' The payload maps Integer keys to Boolean values. Publishing a dictionary and then changing
    ''' it also changes what subscribers hold, because they receive the same instance.
    ''' </summary>
    Public Class SetFamilyBannerMembersIsEnabledEvent
        Inherits CompositePresentationEvent(Of Dictionary(Of Integer, Boolean))

    End Class

    ''' <summary>
    ''' Both properties are read-only and set only in the constructors. To change the banner target,
    ''' publish a new payload instead of editing one that was already sent.
    ''' </summary>
    Public Class FamilyBannerPayload

        Private m_Family As Tormevo.Model.Family
        Private m_SelectedIndividual As Tormevo.Model.Individual

        ''' <summary>
        ''' This is Nothing whenever the constructor received Nothing.
        ''' </summary>
        Public ReadOnly Property Family() As Tormevo.Model.Family
            Get
                Return m_Family
            End Get
        End Property

        ''' <summary>
        ''' This is Nothing for a Nothing input or for a family with no individuals.
        ''' </summary>
        Public ReadOnly Property SelectedIndividual() As Tormevo.Model.Individual
            Get
                Return m_SelectedIndividual
            End Get
        End Property

        ''' <summary>
        ''' Family is read from the individual, so with this constructor the two properties always
        ''' agree. A Nothing individual leaves both properties Nothing.
        ''' </summary>
        Public Sub New(selectedIndividual As Tormevo.Model.Individual)
            If selectedIndividual IsNot Nothing Then
                m_SelectedIndividual = selectedIndividual
                m_Family = m_SelectedIndividual.Family
            Else
                m_SelectedIndividual = Nothing
                m_Family = Nothing
            End If
        End Sub

        ''' <summary>
        ''' The selected individual is always the first entry of AllIndividuals, so the order of
        ''' that list decides who is selected. An empty list leaves SelectedIndividual Nothing while
        ''' Family is still set.
        ''' </summary>
        Public Sub New(family As Tormevo.Model.Family)
            If family IsNot Nothing Then
                m_Family = family
                If m_Family.AllIndividuals.Count > 0 Then
                    m_SelectedIndividual = m_Family.AllIndividuals(0)
                Else
                    m_SelectedIndividual = Nothing
                End If
            Else
                m_Family = Nothing
                m_SelectedIndividual = Nothing
            End If
        End Sub

        ''' <summary>
        ''' This lets a publisher pass an Individual or Family straight to UpdateFamilyBannerEvent.
        ''' A variable holding Nothing still goes through the constructor, so subscribers receive a
        ''' payload with both properties Nothing rather than a Nothing payload.
        ''' </summary>
        Public Shared Widening Operator CType(Value As Tormevo.Model.Individual) As FamilyBannerPayload
            Return New FamilyBannerPayload(Value)
        End Operator

        Public Shared Widening Operator CType(Value As Tormevo.Model.Family) As FamilyBannerPayload
            Return New FamilyBannerPayload(Value)
        End Operator

    End Class

#End Region

#Region "Update ParticipantServices Left Nav Panel Menu"


    ''' <summary>
    ''' The payload is the same IList instance the publisher holds. Changing the list after
    ''' publishing also changes what subscribers see.
    ''' </summary>
    Public Class ParticipantServicesNewFamilyLeftNavPanelEvent
        Inherits CompositePresentationEvent(Of IList(Of NavMenuItem))

    End Class

    Public Class ParticipantServicesNewFamilyLeftNavPanelMenuIconsEvent
        Inherits CompositePresentationEvent(Of Object)

    End Class

    Public Class NewLocationParticipantServicesEvent
        Inherits CompositePresentationEvent(Of Object)

    End Class


    Public Class NewLocationVendorServicesEvent
        Inherits CompositePresentationEvent(Of Object)

    End Class

    Public Class VendorAuthorizationEvent
        Inherits CompositePresentationEvent(Of Object)

    End Class

    Public Class ParticipantServicesUpdateLeftNavPanelEvent
        Inherits CompositePresentationEvent(Of IList(Of NavMenuItem))

    End Class

    Public Class VendorAuthorizationUpdateLeftNavPanelEvent
        Inherits CompositePresentationEvent(Of IList(Of NavMenuItem))

    End Class

    Public Class ParticipantServicesUpdateLeftNavPanelMenuIconsEvent
        Inherits CompositePresentationEvent(Of Object)

    End Class


    Public Class ParticipantServicesClearLeftNavPanelMenuIconsEvent
        Inherits CompositePresentationEvent(Of Object)

    End Class

#End Region

#Region "Update Menu"


    Public Class ParticipantServicesUpdateMenuEvent
        Inherits CompositePresentationEvent(Of IList(Of NavMenuItem))

    End Class

    Public Class VendorServicesUpdateMenuEvent
        Inherits CompositePresentationEvent(Of IList(Of NavMenuItem))

    End Class

    ''' <summary>
    ''' The payload has the same Integer to Boolean shape as SetFamilyBannerMembersIsEnabledEvent,
    ''' but it is a separate channel.
    ''' </summary>
    Public Class StaticMenuItemsUpdateEvent
        Inherits CompositePresentationEvent(Of Dictionary(Of Integer, Boolean))

    End Class

    ''' <summary>
    ''' The payload is an IList of NavigationObject, passed by reference to every subscriber.
    ''' </summary>
    Public Class SavePageUpdateTime
        Inherits CompositePresentationEvent(Of IList(Of NavigationObject))

    End Class

#End Region

#Region "Shell Popup Events"
    Public Class SetShellPopupVisibilityEvent
        Inherits CompositePresentationEvent(Of ShellPopupPayload)

    End Class

    Public Class SetShellMaskVisibilityEvent
        Inherits CompositePresentationEvent(Of Boolean)

    End Class

    ''' <summary>
    ''' This is the payload of SetShellPopupVisibilityEvent. ShowPopup defaults to False, so a
    ''' payload built without setting it carries False.
    ''' </summary>
    Public Class ShellPopupPayload
        Public Property ViewModel As ViewModelBase
        Public Property ShowPopup As Boolean = False
    End Class
#End Region

#Region "Unhandled Exception Events"

    ''' <summary>
    ''' The payload is an ErrorVM, not an Exception.
    ''' </summary>
    Public Class UnhandledExceptionEvent
        Inherits CompositePresentationEvent(Of ErrorVM)

    End Class

#End Region
#Region "Measurement Standard Properties"
    Public Class IsMeasurementStandardChangeEvent
        Inherits CompositePresentationEvent(Of Boolean)

    End Class

    ''' <summary>
    ''' The payload is typed Object, so any value or Nothing may be published. Nothing here limits
    ''' it.
    ''' </summary>
    Public Class ConnectivityChangeEvent
        Inherits CompositePresentationEvent(Of Object)

    End Class

#End Region

End Namespace


#Region "Home Page Events"
Namespace Events
    ''' <summary>
    ''' The payload is a Boolean, delivered as published.
    ''' </summary>
    Public Class PendingListLinkVisiableEvent
        Inherits CompositePresentationEvent(Of Boolean)

    End Class
    ''' <summary>
    ''' The payload is a Boolean. This is a separate channel from LoginSuccessfull.
    ''' </summary>
    Public Class UserLogingInEvent
        Inherits CompositePresentationEvent(Of Boolean)

    End Class
End Namespace
#End Region
