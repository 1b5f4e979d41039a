Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor record, as the view models read it.
    ''' </summary>
    Public Class Vendor
        Inherits ModelBase

        Public Property CurrentVendorAuthorization As VendorAuthorization
        Public Property WicId As String
        Public Property Name As String
        Public Property Communication As String
        Public Property ReauthorizationVendorAuthorization As VendorAuthorization
        Public Property ApplicationId As Integer
        Public Property CurrentPhysicalAddress As Address
        Public Property VendorContactPersons As List(Of VendorContactPerson)
        Public Property VendorSNAPId As String
        Public Property LocalAgencyID As Integer?
        Public Property IsReAuthorizing As Boolean
        Public Property IsCorporate As Boolean
        Public Property Confirmation As String
        Public Property MailingAddress As Address
        Public Property DoNotContact As Boolean?
        Public Property VendorParent As VendorParent
        Public Property CommentThreadID As Integer?
        Public Property IsHighRisk As Boolean
        Public Property CurrentVendorOperation As VendorOperation
        Public Property VendorStoreType As Lookup.VendorStoreType
        Public Property StoreTypeId As Integer
        Public Property OwnershipTypeId As Integer
        Public Property VendorParentID As Integer?
        Public Property VendorStoreTypeID As Integer
        Public Property VendorOwnershipTypeID As Integer
        Public Property VendorSortField As String
        Public Property StateTaxId As String
        Public Property FederalTaxId As String
        Public Property FoodPermitNumber As String
        Public Property Probationable As Boolean
        Public Property FirstProbationSent As Boolean
        Public Property SecondProbationSent As Boolean
        Public Property IsMailingAddressDifferent As Boolean
        Public Property MailingAddressID As Integer?
        Public Property Phone As Phone
        Public Property FaxNumber As Phone
        Public Property LocalAgency As LocalAgency
        Public Property VendorOwners As List(Of VendorOwner)
        Public Property PhysicalAddressHistory As List(Of Address)
        ''' <summary>Bit 1: communications go to the corporate parent rather than the store.</summary>
        Public Property ctCommunicationPreferenceID As Integer?
        Public Property StatusDisplay As String
        ''' <summary>Name of the corporate parent.</summary>
        Public Property Parent As String
        Public Property ContactEmailAddress As String
        Public Property ParentEmailAddress As String
        Public Property MailingAddress1 As String
        Public Property MailingAddress2 As String
        Public Property MailingCity As String
        Public Property MailingStateAbbreviation As String
        Public Property MailingZipCode As String
        Public Property ParentAddress1 As String
        Public Property ParentAddress2 As String
        Public Property ParentCity As String
        Public Property ParentMailingStateAbbreviation As String
        Public Property ParentZipCode As String
        ''' <summary>The vendor's status as the vendor screen keeps it (0, 1 and 3 leave the vendor editable).</summary>
        Public Property VendorStatus As Integer
        ''' <summary>The vendor's links to its owners, with each owner's share and whether it is active.</summary>
        Public Property VendorToVendorOwners As List(Of VendorToVendorOwner)
        ''' <summary>The other states the vendor's operation is authorized in.</summary>
        Public Property VendorOperationToStates As List(Of VendorOperationToState)

        Public Shared Function GetVendor(ID As Integer) As Vendor
            Return DataServicesFactory.GetVendorDataservice().GetVendor(ID)
        End Function

        ''' <summary>The vendor whose current WIC ID is WicID; Nothing when there is none.</summary>
        Public Shared Function GetVendorByWicID(WicID As String) As Vendor
            Return DataServicesFactory.GetVendorDataservice().SearchVendorByID(WicID, False).FirstOrDefault()
        End Function

        Public Shared Function GetVendorBySNAPID(SNAPID As String) As Vendor
            Return DataServicesFactory.GetVendorDataservice().GetVendorBySNAPID(SNAPID)
        End Function

        ''' <summary>The vendor's latest WIC ID history row made from FromDate through ToDate (any date when not given).</summary>
        Public Shared Function GetVendorWIC(VendorID As Integer, Optional FromDate As Date? = Nothing, Optional ToDate As Date? = Nothing) As VendorWICIdHistory
            Return DataServicesFactory.GetVendorDataservice().GetVendorWicIdHistory(VendorID, FromDate, ToDate).LastOrDefault()
        End Function

        Public Shared Function GetVendorOwners(VendorID As Integer) As List(Of VendorOwner)
            Dim v = GetVendor(VendorID)
            Return If(v?.VendorOwners, New List(Of VendorOwner))
        End Function

        Public Shared Function GetLocalAgencies() As List(Of LocalAgency)
            Return DataServicesFactory.GetVendorDataservice().GetVendorLocalAgencies()
        End Function

        Public Shared Function SearchVendors(Filter As VendorSearchFilter) As List(Of VendorSearchResult)
            Return DataServicesFactory.GetVendorDataservice().SearchVendors(Filter)
        End Function

        ''' <summary>How many vendors the filter finds, all pages together.</summary>
        Public Shared Function GetSearchVendorCount(Filter As VendorSearchFilter) As Integer
            Return DataServicesFactory.GetVendorDataservice().GetSearchVendorCount(Filter)
        End Function

        Public Shared Sub UpdateVendorCommentThreadID(VendorID As Integer, CommentThreadID As Integer?)
            DataServicesFactory.GetVendorDataservice().UpdateVendorCommentThreadID(VendorID, CommentThreadID)
        End Sub

        ''' <summary>True when another vendor already has this vendor's SNAP ID.</summary>
        Public Function SNAPIDCheck() As Boolean
            Dim other = GetVendorBySNAPID(VendorSNAPId)
            Return other IsNot Nothing AndAlso other.ID <> ID
        End Function

        ''' <summary>The other vendors at the same street address and ZIP code.</summary>
        Public Function FindDuplicateVendors(PhysicalAddress As Address) As List(Of Vendor)
            Return DataServicesFactory.GetVendorDataservice().FindDuplicateVendors(PhysicalAddress, ID)
        End Function

        Public Function GetVendorPhysicalAddress(VendorID As Integer) As Address
            Return GetVendor(VendorID)?.CurrentPhysicalAddress
        End Function

        Public Function GetHoursOfOperation(VendorOperationID As Integer) As List(Of HoursOfOperation)
            Return DataServicesFactory.GetVendorDataservice().GetHoursOfOperation(VendorOperationID)
        End Function

        ''' <summary>Sets the vendor's high-risk flag from whether one of its high risk records is in force.</summary>
        Public Sub ResetHighRisk()
            IsHighRisk = VendorHighRisk.GetCurrentHighRisksByVendor(ID).Count > 0
            DataServicesFactory.GetVendorDataservice().SetVendorHighRisk(ID, IsHighRisk)
        End Sub

        ''' <summary>
        ''' Saves the vendor with its status, address, operation, hours, owners and their links, the operation's
        ''' states, and the slot-override flags and assessment answers on its current authorization; the vendor and
        ''' each saved part take back the IDs they got, so saving again updates them.
        ''' </summary>
        Public Sub Save(VendorStatus As Integer, PhysicalAddress As Address, Operation As VendorOperation, HoursOfOperations As List(Of HoursOfOperation),
                        Owners As List(Of VendorOwner), VendorToVendorOwners As List(Of VendorToVendorOwner), OperationToStates As List(Of VendorOperationToState),
                        SlotOverrideRequired As Boolean, SlotOverrideAuthorized As Boolean, AssessmentAnswers As List(Of AssessmentAnswer))
            Me.VendorStatus = VendorStatus
            CurrentPhysicalAddress = PhysicalAddress
            VendorOwners = Owners
            CurrentVendorOperation = Operation
            Me.VendorToVendorOwners = VendorToVendorOwners
            VendorOperationToStates = OperationToStates
            If CurrentVendorAuthorization Is Nothing Then CurrentVendorAuthorization = New VendorAuthorization
            CurrentVendorAuthorization.SlotOverrideRequired = SlotOverrideRequired
            CurrentVendorAuthorization.SlotOverrideAuthorized = SlotOverrideAuthorized
            CurrentVendorAuthorization.AssessmentAnswers = AssessmentAnswers
            Dim saved = DataServicesFactory.GetVendorDataservice().SaveVendor(Me, HoursOfOperations)
            ID = saved.ID
            ApplicationId = saved.ApplicationId
            If Operation IsNot Nothing Then Operation.ID = saved.CurrentVendorOperation.ID
            CurrentVendorAuthorization.ID = saved.CurrentVendorAuthorization.ID
            For i = 0 To If(Owners?.Count, 0) - 1
                Owners(i).ID = saved.VendorOwners(i).ID
            Next
            For i = 0 To If(VendorToVendorOwners?.Count, 0) - 1
                VendorToVendorOwners(i).VendorOwner.ID = saved.VendorToVendorOwners(i).VendorOwner.ID
            Next
            For i = 0 To If(OperationToStates?.Count, 0) - 1
                OperationToStates(i).VendorOperationID = saved.VendorOperationToStates(i).VendorOperationID
            Next
            For i = 0 To If(AssessmentAnswers?.Count, 0) - 1
                AssessmentAnswers(i).ID = saved.CurrentVendorAuthorization.AssessmentAnswers(i).ID
            Next
        End Sub

        ''' <summary>The vendor's events of that type (of every type when Nothing) dated from StartDate through EndDate (either end open when not given).</summary>
        Public Function GetVendorEventHistory(EventType As VendorEventType?, StartDate As Date?, EndDate As Date?) As List(Of VendorEvent)
            Return DataServicesFactory.GetVendorDataservice().GetVendorEvents(ID, EventType, StartDate, EndDate)
        End Function

        ''' <summary>
        ''' The vendor's current authorization's step for that system-defined step; a finished step
        ''' only when IncludeFinished. Nothing when the vendor has no current authorization or no such step.
        ''' </summary>
        Public Shared Function GetCurrentSystemDefinedAuthorizationStep(Vendor As Vendor, SystemStep As VendorAuthorization.SystemVendorAuthorizationSteps, IncludeFinished As Boolean) As VendorAuthorizationStep
            If Vendor Is Nothing OrElse Vendor.CurrentVendorAuthorization Is Nothing Then Return Nothing
            Return VendorAuthorization.GetVendorAuthorizationSteps(Vendor.CurrentVendorAuthorization.ID).
                FirstOrDefault(Function(_S) _S.SystemDefinedVendorAuthorizationStepID = SystemStep AndAlso (IncludeFinished OrElse Not _S.IsFinished))
        End Function

        ''' <summary>Gives the vendor a new WIC ID (stamp): it becomes the vendor's WicId and is kept in the vendor's WIC ID history.</summary>
        Public Sub AddNewWicId(NewWicId As String)
            DataServicesFactory.GetVendorDataservice().AddVendorWicId(ID, NewWicId)
            WicId = NewWicId
        End Sub

        ''' <summary>True while one of the vendor's investigations has a compliance buy not completed yet.</summary>
        Public ReadOnly Property HasExistingOpenComplianceBuy As Boolean
            Get
                Return DataServicesFactory.GetVendorDataservice().HasOpenComplianceBuy(ID)
            End Get
        End Property

        ''' <summary>True while one of the vendor's investigations has an inventory audit not completed yet.</summary>
        Public ReadOnly Property HasExistingOpenInventoryAudit As Boolean
            Get
                Return DataServicesFactory.GetVendorDataservice().HasOpenInventoryAudit(ID)
            End Get
        End Property

        ''' <summary>The vendor's peer group assignment in effect today (the latest started); Nothing when there is none.</summary>
        Public Shared Function GetCurrentPeerGroupAssignment(VendorID As Integer) As PeerGroupAssignment
            Dim today As Date = TormevoDate.Today
            Return DataServicesFactory.GetVendorDataservice().GetPeerGroupAssignments(VendorID).
                Where(Function(a) a.StartDate.Date <= today AndAlso (Not a.EndDate.HasValue OrElse a.EndDate.Value.Date >= today)).
                OrderByDescending(Function(a) a.StartDate).FirstOrDefault()
        End Function


        ''' <summary>The other vendor that already has this vendor's SNAP ID; Nothing when there is none.</summary>
        Public Function DuplicateSNAPIDCheck() As Vendor
            Dim other = GetVendorBySNAPID(VendorSNAPId)
            Return If(other IsNot Nothing AndAlso other.ID <> ID, other, Nothing)
        End Function


        ''' <summary>Days before its current authorization expires from which an authorized vendor can be reauthorized.</summary>
        Public Const ReauthorizationWindowDays As Integer = 180

        ''' <summary>
        ''' True when none of the vendor's appeals is still waiting for its outcome (every appeal
        ''' hearing of the vendor has one), so the vendor can reapply.
        ''' </summary>
        Public ReadOnly Property IsCompletelyAppealed As Boolean
            Get
                Return DataServicesFactory.GetVendorDataservice().GetVendorAppealHearings(ID).All(Function(_Hearing) _Hearing.HearingOutcome IsNot Nothing)
            End Get
        End Property

        ''' <summary>
        ''' True when a disqualified vendor can reapply: its disqualification (its current
        ''' authorization) has ended and none of its appeals is still waiting.
        ''' </summary>
        Public ReadOnly Property IsDisqualifiedReapplyEnabled As Boolean
            Get
                Return CurrentVendorAuthorization IsNot Nothing AndAlso CurrentVendorAuthorization.ExpirationDate < Date.Today AndAlso IsCompletelyAppealed
            End Get
        End Property

        ''' <summary>
        ''' True when an authorized vendor that is not reauthorizing yet can start its
        ''' reauthorization: its current authorization expires within ReauthorizationWindowDays.
        ''' </summary>
        Public ReadOnly Property IsAuthorizeReauthorizeEnabled As Boolean
            Get
                Return Not IsReAuthorizing AndAlso CurrentVendorAuthorization IsNot Nothing AndAlso
                    CurrentVendorAuthorization.VendorAuthorizationStatusID = Tormevo.Utility.Enums.VendorAuthorizationStatusType.Authorized AndAlso
                    CurrentVendorAuthorization.ExpirationDate <= Date.Today.AddDays(ReauthorizationWindowDays)
            End Get
        End Property

        ''' <summary>
        ''' Starts the vendor's reauthorization: a new authorization, in approval, becomes its
        ''' reauthorization authorization and the vendor is reauthorizing.
        ''' </summary>
        Public Sub BeginReauthorization()
            ReauthorizationVendorAuthorization = DataServicesFactory.GetVendorDataservice().BeginVendorReauthorization(ID)
            IsReAuthorizing = True
        End Sub

        ''' <summary>True when one of the vendor's monitoring visits is not closed yet.</summary>
        Public ReadOnly Property HasExistingOpenMonitoringVisit As Boolean
            Get
                Return DataServicesFactory.GetVendorDataservice().GetOpenMonitoringVisitCount(ID) > 0
            End Get
        End Property

        ''' <summary>How many participants (families) redeemed food instruments at that vendor.</summary>
        Public Shared Function GetUniqueParticipantsServed(VendorID As Integer) As Integer
            Return DataServicesFactory.GetVendorDataservice().GetUniqueParticipantsServed(VendorID)
        End Function

        ''' <summary>How many vendors of the state agency's local agencies are authorized.</summary>
        Public Shared Function GetCountOfAllAuthorizedVendors(StateAgencyID As Integer) As Integer
            Return DataServicesFactory.GetVendorDataservice().GetCountOfAllAuthorizedVendors(StateAgencyID)
        End Function

        ''' <summary>
        ''' Moves each vendor of the evaluation whose suggested (or next best) peer group was chosen
        ''' to that peer group from today on. True once stored.
        ''' </summary>
        Public Shared Function MassPeerGroupUpdate(Evaluations As List(Of MassPeerGroupEvalItem)) As Boolean
            Dim _Assignments = (From _Item In Evaluations
                                Where _Item.SelectedSuggested OrElse _Item.SelectedNextBest
                                Select New VendorPeerGroupAssignment With {.VendorID = _Item.VendorID,
                                                                           .PeerGroupID = If(_Item.SelectedSuggested, _Item.SuggestedPeerGroupID, _Item.NextBestPeerGroupID),
                                                                           .EffectiveDate = Date.Today,
                                                                           .AssignedByAppUserID = AppUser.LoggedInUserID}).ToList()
            DataServicesFactory.GetVendorDataservice().SaveVendorPeerGroupAssignments(_Assignments)
            Return True
        End Function

        ''' <summary>
        ''' The peer group evaluation of every vendor: its current peer group and the peer groups
        ''' whose criteria (those the active criteria setting uses) it meets best and next best.
        ''' </summary>
        Public Shared Function GetMassPeerGroupEvalList() As List(Of MassPeerGroupEvalItem)
            Return DataServicesFactory.GetVendorDataservice().GetMassPeerGroupEvalList()
        End Function
    End Class
End Namespace
