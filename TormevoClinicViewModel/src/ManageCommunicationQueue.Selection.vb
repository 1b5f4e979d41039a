' Keeps track of which participant communication is selected across six category lists
' (appointment, family, finance, food, operations and vendor) and sets the preview and attachment
' buttons to match. When a list's selection changes, ProcessSelectedCommunicationChange reads that
' list's selection through GetSelectedCommunicationByControlType and clears the selection in the
' other lists. It then refreshes the attachment collection and raises change notifications. Other
' helpers gather every item checked for email, print or phone across the lists, turn the
' communication-method checkboxes into integer IDs, and find a queue entry's family, clinic and
' local agency from whichever ID it carries. Appointments and families named by the queue are
' fetched in slices of 5000 IDs and appended to caches that the lookups then search.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Model
Imports Tormevo.Framework
Imports Tormevo.Framework.View
Imports Tormevo.Framework.ViewModel
Imports Tormevo.Framework.DataAccess
Imports Tormevo.Framework.Controls
Imports Tormevo.Common

Partial Public Class ManageCommunicationQueue
    Inherits ViewModelBase
    Implements ISavable

#Region "Member Variables"
    ''' <summary>
    ''' Queue entries whose FamilyID values BuildListOfFamilies reads to decide which families still
    ''' need fetching.
    ''' </summary>
    Private m_CommunicationQueue As ObservableCollection(Of CommunicationQueue)
    ''' <summary>
    ''' Attachment rows for the selected email communication; ProcessSelectedCommunicationChange
    ''' creates it on first use and refills it on each email selection.
    ''' </summary>
    Private m_Attachments As ObservableCollection(Of ManageCommunicationAttachment)

    ''' <summary>
    ''' The one communication selected across all six lists. It is only replaced when the new
    ''' selection is not Nothing, so clearing a list leaves the previous value here.
    ''' </summary>
    Private m_SelectedFilteredMassParticipantCommunications As ParticipantCommunication
    ''' <summary>
    ''' Set by ProcessSelectedCommunicationChange: true for email or print items, false otherwise.
    ''' </summary>
    Private m_IsPreviewButtonEnabled As Boolean
    Private m_IsAttachmentsButtonEnabled As Boolean
    ''' <summary>
    ''' Family cache that GetCommunicationFamily searches by ID; BuildListOfFamilies only appends to
    ''' it.
    ''' </summary>
    Private m_AllFamilies As List(Of Family)
    ''' <summary>
    ''' Appointment cache that BuildListOfAppointments appends to in batches.
    ''' </summary>
    Private m_AllAppointments As List(Of Model.Appointment)
    ''' <summary>
    ''' Checkbox states that GetSelectedCommunicationMethods reads, and only while the
    ''' communication-method filter is on.
    ''' </summary>
    Private m_IsMail As Boolean
    Private m_IsEMail As Boolean
    Private m_IsPhone As Boolean
    ''' <summary>
    ''' IDs requested by the last fetch, compared with the current queue so a fetch runs only when a
    ''' new ID appears; after a fetch it holds the whole current ID list, not just the new IDs.
    ''' </summary>
    Private m_FamilyIDs As List(Of Integer)
    Private m_AppointmentIDs As List(Of Integer)

#End Region


#Region "Private Functions"
    ''' <summary>
    ''' Turns the mail, phone and email checkboxes into method IDs, in that order, with email adding
    ''' two IDs. With the filter on and mail and email checked, the result is {1, 2, 5}. With the
    ''' filter off the list is empty whatever is checked.
    ''' </summary>
    Private Function GetSelectedCommunicationMethods() As List(Of Integer)
        Dim cmList As New List(Of Integer)

        If Me.IsCommunicationMethodFilter Then


            'mail
            If m_IsMail Then
                cmList.Add(1)
            End If


            'phone
            If m_IsPhone Then
                cmList.Add(3)
            End If
            'email
            If m_IsEMail Then
                cmList.Add(2)
                cmList.Add(5)
            End If

        End If
        Return cmList
    End Function


    ''' <summary>
    ''' Returns the items checked for at least one channel (email, print or phone). A Nothing list
    ''' gives an empty list, never Nothing.
    ''' </summary>
    Private Function GetCheckedCommunications(ByVal CommunicationList As ObservableCollection(Of ParticipantCommunication)) As List(Of ParticipantCommunication)
        Dim retVal As New List(Of ParticipantCommunication)
        If CommunicationList IsNot Nothing Then
            retVal = (From x In CommunicationList
                      Where x.Email = True OrElse x.Print = True OrElse x.Phone = True
                      Select x).ToList
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Joins the checked items of every list that exists, in the fixed order appointment, family,
    ''' finance, food, operations, vendor. Lists that are Nothing are skipped, so the result may be
    ''' empty but is never Nothing.
    ''' </summary>
    Private Function GetAllCheckedCommunications() As List(Of ParticipantCommunication)
        Dim retVal As New List(Of ParticipantCommunication)

        If Not m_AppointmentCommunicationControl Is Nothing Then
            retVal.AddRange(GetCheckedCommunications(m_AppointmentCommunicationControl.AppointmentCommunicationsControlList))
        End If
        If Not m_FamilyCommunicationControl Is Nothing Then
            retVal.AddRange(GetCheckedCommunications(m_FamilyCommunicationControl.FamilyCommunicationsControlList))
        End If
        If Not m_FinanceCommunicationControl Is Nothing Then
            retVal.AddRange(GetCheckedCommunications(m_FinanceCommunicationControl.FinanceCommunicationsControlList))
        End If
        If Not m_FoodCommunicationControl Is Nothing Then
            retVal.AddRange(GetCheckedCommunications(m_FoodCommunicationControl.FoodCommunicationsControlList))
        End If
        If Not m_OperationsCommunicationControl Is Nothing Then
            retVal.AddRange(GetCheckedCommunications(m_OperationsCommunicationControl.OperationsCommunicationsControlList))
        End If
        If Not m_VendorCommunicationControl Is Nothing Then
            retVal.AddRange(GetCheckedCommunications(m_VendorCommunicationControl.VendorCommunicationsControlList))
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' FamilyID wins and is looked up only in the m_AllFamilies cache, so a family not yet loaded
    ''' gives Nothing. Otherwise an IndividualID is resolved through Family.GetIndividual and that
    ''' individual's Family. With neither ID the result is Nothing.
    ''' </summary>
    Private Function GetCommunicationFamily(ByVal _Communication As CommunicationQueue) As Family
        Dim objFamily As Family = Nothing
        Dim objIndividual As Individual = Nothing

        If _Communication.FamilyID.HasValue Then
            objFamily = (From item As Family In m_AllFamilies
                         Where item.ID = _Communication.FamilyID.Value).FirstOrDefault
        ElseIf _Communication.IndividualID.HasValue Then
            objIndividual = Family.GetIndividual(_Communication.IndividualID.Value)
            objFamily = objIndividual.Family
        End If

        Return objFamily
    End Function

    ''' <summary>
    ''' A ClinicID is matched in the cached clinic list; otherwise the clinic of the family from
    ''' GetCommunicationFamily is used. First raises an exception when no cached clinic has the ID,
    ''' and the family branch needs GetCommunicationFamily to return a family. With none of the
    ''' three IDs the result is Nothing.
    ''' </summary>
    Private Function GetCommunicationClinic(ByVal _Communication As CommunicationQueue) As Model.Clinic

        Dim objFamily As Model.Family = Nothing
        Dim objClinic As Model.Clinic = Nothing
        Dim clinicList As List(Of Model.Clinic) = Model.Clinic.GetClinicsFromCache

        If _Communication.ClinicID.HasValue Then
            objClinic = (From item As Model.Clinic In clinicList
                         Where item.ID = _Communication.ClinicID.Value).First
        ElseIf _Communication.FamilyID.HasValue OrElse _Communication.IndividualID.HasValue Then
            objFamily = GetCommunicationFamily(_Communication)
            objClinic = objFamily.Clinic
        End If

        Return objClinic


    End Function

    ''' <summary>
    ''' Last step of the lookup chain: LocalAgencyID wins; otherwise the agency of the clinic from
    ''' GetCommunicationClinic, which itself falls back to family or individual. For example, an
    ''' entry with only an IndividualID goes individual, then family, then clinic, then local
    ''' agency. With none of the four IDs the result is Nothing.
    ''' </summary>
    Private Function GetCommunicationLocalAgency(ByVal _Communication As CommunicationQueue) As LocalAgency

        Dim objLocalAgency As Model.LocalAgency = Nothing

        ' first check assuming that the local agency id is set
        If _Communication.LocalAgencyID.HasValue Then
            objLocalAgency = LocalAgency.GetLocalAgency(_Communication.LocalAgencyID.Value)
        ElseIf _Communication.ClinicID.HasValue OrElse _Communication.FamilyID.HasValue OrElse _Communication.IndividualID.HasValue Then
            Dim objClinic As Model.Clinic = GetCommunicationClinic(_Communication)
            objLocalAgency = objClinic.LocalAgency
        End If

        Return objLocalAgency

    End Function

    ''' <summary>
    ''' Fetches appointments named by the queue that the previous call did not request. Only the
    ''' distinct IDs missing from m_AppointmentIDs are sent, in slices of 5000 per service call. For
    ''' example, 12,000 new IDs give three calls of 5000, 5000 and 2000 at index 0, 5000 and 10000.
    ''' Index then reaches 15000 and the loop stops.
    ''' </summary>
    Private Sub BuildListOfAppointments(ByRef _CommunicationQueueList As ObservableCollection(Of CommunicationQueue))
        Dim AppointmentIDList As List(Of Integer) = (From x In _CommunicationQueueList Where x.AppointmentID.HasValue Select x.AppointmentID.Value).Distinct.ToList
        Dim ExceptAppointmentIDs As List(Of Integer) = AppointmentIDList.Except(m_AppointmentIDs).ToList

        If ExceptAppointmentIDs.Any Then
            ' Stores the full current ID set, so the next call fetches only IDs that appear after
            ' this one.
            m_AppointmentIDs = AppointmentIDList


            'retrieve all the appointments in batches

            Dim index As Integer = 0
            Dim sliceSize As Integer = 5000
            Dim moreAppointments As List(Of Model.Appointment)


            While (index < ExceptAppointmentIDs.Count)
                moreAppointments = DataServicesFactory.GetAppointmentDataService.GetAppointmentsByIDs((From i As Integer In ExceptAppointmentIDs
                                                                                                       Select i Skip index Take sliceSize).ToList)
                m_AllAppointments.AddRange(moreAppointments)
                index += sliceSize
            End While

        End If
    End Sub


    ''' <summary>
    ''' Same batched fetch as BuildListOfAppointments, but for families. The distinct FamilyIDs are
    ''' read from m_CommunicationQueue and compared with m_FamilyIDs. The new ones are loaded 5000
    ''' at a time into m_AllFamilies, which GetCommunicationFamily then searches.
    ''' </summary>
    Private Sub BuildListOfFamilies(ByRef _CommunicationQueueList As ObservableCollection(Of CommunicationQueue))

        Dim FamilyIDList As List(Of Integer) = (From x In m_CommunicationQueue Where x.FamilyID.HasValue Select x.FamilyID.Value).Distinct.ToList
        Dim ExceptFamilyIDs As List(Of Integer) = FamilyIDList.Except(m_FamilyIDs).ToList

        If ExceptFamilyIDs.Any Then
            m_FamilyIDs = FamilyIDList


            'retrieve all the families in batches

            Dim index As Integer = 0
            Dim sliceSize As Integer = 5000
            Dim moreFamilies As List(Of Family)


            While (index < ExceptFamilyIDs.Count)
                moreFamilies = DataServicesFactory.GetFamilyDataservice.GetMultipleFamilies((From i As Integer In ExceptFamilyIDs
                                                                                             Select i Skip index Take sliceSize).ToList)
                m_AllFamilies.AddRange(moreFamilies)
                index += sliceSize
            End While

        End If
    End Sub

    ''' <summary>
    ''' Finds the list whose selected item has the given ID and returns that list's whole collection
    ''' through the ByRef argument. The first match wins, in the order appointment, family, finance,
    ''' food, operations, vendor. If no list matches, the argument is set to Nothing.
    ''' </summary>
    Private Sub GetSelectedCommunicationsControlList(ByVal SelectedCommunicationsID As Integer, ByRef SelectedCommunicationsControlList As ObservableCollection(Of ParticipantCommunication))
        If AppointmentCommunicationControl IsNot Nothing AndAlso AppointmentCommunicationControl.SelectedFilteredAppointmentCommunications IsNot Nothing AndAlso AppointmentCommunicationControl.SelectedFilteredAppointmentCommunications.ID = SelectedCommunicationsID Then
            SelectedCommunicationsControlList = AppointmentCommunicationControl.AppointmentCommunicationsControlList
        ElseIf FamilyCommunicationControl IsNot Nothing AndAlso FamilyCommunicationControl.SelectedFilteredFamilyCommunications IsNot Nothing AndAlso FamilyCommunicationControl.SelectedFilteredFamilyCommunications.ID = SelectedCommunicationsID Then
            SelectedCommunicationsControlList = FamilyCommunicationControl.FamilyCommunicationsControlList
        ElseIf FinanceCommunicationControl IsNot Nothing AndAlso FinanceCommunicationControl.SelectedFilteredFinanceCommunications IsNot Nothing AndAlso FinanceCommunicationControl.SelectedFilteredFinanceCommunications.ID = SelectedCommunicationsID Then
            SelectedCommunicationsControlList = FinanceCommunicationControl.FinanceCommunicationsControlList
        ElseIf FoodCommunicationControl IsNot Nothing AndAlso FoodCommunicationControl.SelectedFilteredFoodCommunications IsNot Nothing AndAlso FoodCommunicationControl.SelectedFilteredFoodCommunications.ID = SelectedCommunicationsID Then
            SelectedCommunicationsControlList = FoodCommunicationControl.FoodCommunicationsControlList
        ElseIf OperationsCommunicationControl IsNot Nothing AndAlso OperationsCommunicationControl.SelectedFilteredOperationsCommunications IsNot Nothing AndAlso OperationsCommunicationControl.SelectedFilteredOperationsCommunications.ID = SelectedCommunicationsID Then
            SelectedCommunicationsControlList = OperationsCommunicationControl.OperationsCommunicationsControlList
        ElseIf VendorCommunicationControl IsNot Nothing AndAlso VendorCommunicationControl.SelectedFilteredVendorCommunications IsNot Nothing AndAlso VendorCommunicationControl.SelectedFilteredVendorCommunications.ID = SelectedCommunicationsID Then
            SelectedCommunicationsControlList = VendorCommunicationControl.VendorCommunicationsControlList
        Else
            SelectedCommunicationsControlList = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Sets the selection to Nothing in every existing list except the one whose type matches the
    ''' sender, and raises a change notification for each control it clears. An object of none of
    ''' the six types clears all six.
    ''' </summary>
    Private Sub ClearOtherCommunicationControlSelections(ByVal SelectedCommunicationControl As Object)
        If Not TypeOf (SelectedCommunicationControl) Is AppointmentCommunicationList AndAlso Not m_AppointmentCommunicationControl Is Nothing Then
            m_AppointmentCommunicationControl.SelectedFilteredAppointmentCommunications = Nothing
            RaisePropertyChanged("AppointmentCommunicationControl")
        End If
        If Not TypeOf (SelectedCommunicationControl) Is FamilyCommunicationList AndAlso Not m_FamilyCommunicationControl Is Nothing Then
            m_FamilyCommunicationControl.SelectedFilteredFamilyCommunications = Nothing
            RaisePropertyChanged("FamilyCommunicationControl")
        End If
        If Not TypeOf (SelectedCommunicationControl) Is FinanceCommunicationList AndAlso Not m_FinanceCommunicationControl Is Nothing Then
            m_FinanceCommunicationControl.SelectedFilteredFinanceCommunications = Nothing
            RaisePropertyChanged("FinanceCommunicationControl")
        End If
        If Not TypeOf (SelectedCommunicationControl) Is FoodCommunicationList AndAlso Not m_FoodCommunicationControl Is Nothing Then
            m_FoodCommunicationControl.SelectedFilteredFoodCommunications = Nothing
            RaisePropertyChanged("FoodCommunicationControl")
        End If
        If Not TypeOf (SelectedCommunicationControl) Is OperationsCommunicationList AndAlso Not m_OperationsCommunicationControl Is Nothing Then
            m_OperationsCommunicationControl.SelectedFilteredOperationsCommunications = Nothing
            RaisePropertyChanged("OperationsCommunicationControl")
        End If
        If Not TypeOf (SelectedCommunicationControl) Is VendorCommunicationList AndAlso Not m_VendorCommunicationControl Is Nothing Then
            m_VendorCommunicationControl.SelectedFilteredVendorCommunications = Nothing
            RaisePropertyChanged("VendorCommunicationControl")
        End If
    End Sub

    ''' <summary>
    ''' Uses the sender's runtime type to choose which list's selection to read; an unknown type
    ''' returns Nothing. The control field for the matched type is read directly, so it must be set.
    ''' </summary>
    Private Function GetSelectedCommunicationByControlType(ByVal SelectedCommunicationControl As Object) As ParticipantCommunication
        If TypeOf (SelectedCommunicationControl) Is AppointmentCommunicationList Then
            Return m_AppointmentCommunicationControl.SelectedFilteredAppointmentCommunications
        ElseIf TypeOf (SelectedCommunicationControl) Is FamilyCommunicationList Then
            Return m_FamilyCommunicationControl.SelectedFilteredFamilyCommunications
        ElseIf TypeOf (SelectedCommunicationControl) Is FinanceCommunicationList Then
            Return m_FinanceCommunicationControl.SelectedFilteredFinanceCommunications
        ElseIf TypeOf (SelectedCommunicationControl) Is FoodCommunicationList Then
            Return m_FoodCommunicationControl.SelectedFilteredFoodCommunications
        ElseIf TypeOf (SelectedCommunicationControl) Is OperationsCommunicationList Then
            Return m_OperationsCommunicationControl.SelectedFilteredOperationsCommunications
        ElseIf TypeOf (SelectedCommunicationControl) Is VendorCommunicationList Then
            Return m_VendorCommunicationControl.SelectedFilteredVendorCommunications
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Handles a selection change from one of the category lists. A Nothing selection, such as the
    ''' one a list gets when it is cleared, ends the method before anything changes, so the current
    ''' selection and button states stay as they were.
    ''' </summary>
    Private Sub ProcessSelectedCommunicationChange(ByVal SelectedCommunicationControl As Object)

        Dim newSelectedMassParticipantCommunications As ParticipantCommunication = GetSelectedCommunicationByControlType(SelectedCommunicationControl)

        If newSelectedMassParticipantCommunications Is Nothing Then
            Exit Sub
        End If
        ' Leaves only the sender's list with a selection.
        ClearOtherCommunicationControlSelections(SelectedCommunicationControl)

        m_SelectedFilteredMassParticipantCommunications = newSelectedMassParticipantCommunications

        ' PreferredID is checked before Print: an email item enables both buttons and lists its
        ' attachments, a print item enables only Preview, and anything else disables both. An item
        ' whose PreferredID is Email and whose Print flag is also set still takes the email
        ' branch.
        If m_SelectedFilteredMassParticipantCommunications.PreferredID = PreferredMethodOfContact.Email Then

            'the Preview and Attachments should be enabled
            'the attachments must be retrieved and filled in

            m_IsPreviewButtonEnabled = True
            m_IsAttachmentsButtonEnabled = True


            ' The collection is created on first use and then cleared before it is filled. Items
            ' from an earlier selection are not kept.
            If m_Attachments Is Nothing Then
                m_Attachments = New ObservableCollection(Of ManageCommunicationAttachment)
            Else
                m_Attachments.Clear()
            End If

            ' Only each attachment's Name is copied into a new ManageCommunicationAttachment row.
            For Each currentAttachmentListItem As AttachmentsList In m_SelectedFilteredMassParticipantCommunications.Attachments
                m_Attachments.Add(New ManageCommunicationAttachment With {.Attachment = currentAttachmentListItem.Name})
            Next

        ElseIf m_SelectedFilteredMassParticipantCommunications.Print Then
            m_IsPreviewButtonEnabled = True
            m_IsAttachmentsButtonEnabled = False
        Else
            m_IsPreviewButtonEnabled = False
            m_IsAttachmentsButtonEnabled = False
        End If

        ' One notification covers the selected item and both button states, raised after all three
        ' fields are set.
        RaisePropertyChanged("SelectedFilteredMassParticipantCommunications", "IsPreviewButtonEnabled", "IsAttachmentsButtonEnabled")

        SetIsAnyPrintSelected()
    End Sub

    ''' <summary>
    ''' Holds one category's items and its selected item for binding. Setting
    ''' SelectedFilteredAppointmentCommunications raises a property change and the
    ''' AppointmentSelectedFilteredMassParticipantCommunicationsChanged event, even when the value
    ''' is Nothing, as it is in ClearOtherCommunicationControlSelections. RemoveMessage passes its
    ''' parameter on through the RemoveAppointmentCommunication event.
    ''' </summary>
    Public Class AppointmentCommunicationList
        Inherits ViewModelBase

        Public Event AppointmentSelectedFilteredMassParticipantCommunicationsChanged()
        Public Event RemoveAppointmentCommunication(ByVal param As Object)
        Public Sub New()

        End Sub

        Private m_AppointmentCommunicationsControlList As New ObservableCollection(Of ParticipantCommunication)
        Public Property AppointmentCommunicationsControlList() As ObservableCollection(Of ParticipantCommunication)
            Get
                Return m_AppointmentCommunicationsControlList
            End Get
            Set(ByVal value As ObservableCollection(Of ParticipantCommunication))
                m_AppointmentCommunicationsControlList = value
                RaisePropertyChanged("AppointmentCommunicationsControlList")
            End Set
        End Property

        ''' <summary>
        ''' Starts as an empty ParticipantCommunication rather than Nothing, so the ID comparison in
        ''' GetSelectedCommunicationsControlList can read it before any real selection is made.
        ''' </summary>
        Private m_SelectedFilteredAppointmentCommunications As New ParticipantCommunication
        Public Property SelectedFilteredAppointmentCommunications() As ParticipantCommunication
            Get
                Return m_SelectedFilteredAppointmentCommunications
            End Get
            Set(ByVal value As ParticipantCommunication)
                m_SelectedFilteredAppointmentCommunications = value
                RaisePropertyChanged("SelectedFilteredAppointmentCommunications")
                RaiseEvent AppointmentSelectedFilteredMassParticipantCommunicationsChanged()
            End Set
        End Property

        ''' <summary>
        ''' A new RelayCommand is built on every read; it can run only while
        ''' SecurityManager.HasUpdateAccess(30007, True) returns true.
        ''' </summary>
        Public ReadOnly Property RemoveMessage As ICommand
            Get
                Return New RelayCommand(AddressOf OnRemoveCommunication, Function() SecurityManager.HasUpdateAccess(30007, True))
            End Get
        End Property

        ''' <summary>
        ''' Only raises the event; whichever handler subscribes performs the actual removal.
        ''' </summary>
        Private Sub OnRemoveCommunication(ByVal param As Object)
            RaiseEvent RemoveAppointmentCommunication(param)
        End Sub
    End Class

    Partial Public Class FamilyCommunicationList
        Inherits ViewModelBase

        Public Event FamilySelectedFilteredMassParticipantCommunicationsChanged As FamilySelectedFilteredMassParticipantCommunicationsChangedEventHandler
        Public Event RemoveFamilyCommunication As RemoveFamilyCommunicationEventHandler

        ''' <summary>
        ''' Created in the constructor, so it is never Nothing on a new instance, whereas
        ''' m_SelectedFilteredFamilyCommunications starts as Nothing.
        ''' </summary>
        Private m_FamilyCommunicationsControlList As ObservableCollection(Of ParticipantCommunication)

        Private m_SelectedFilteredFamilyCommunications As ParticipantCommunication
        Public Sub New()
            m_FamilyCommunicationsControlList = New ObservableCollection(Of ParticipantCommunication)

        End Sub
    End Class

#End Region

End Class
