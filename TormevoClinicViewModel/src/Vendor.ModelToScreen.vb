' Fills the Vendor view model from its loaded models: the vendor record, its operation record, its
' hours of operation and the authorization being modified. SetValues copies plain fields, resolves
' lookup IDs against lists on ConfigurationVM and on this view model, builds the address
' sub-view-models with their print-label handlers, splits owners into active and inactive lists,
' and derives display flags such as the SNAP ID requirement, actual-versus-projected sales
' visibility and the all-day flag. Those lookup lists must already be filled when it runs, because
' several lookups use Single. The assessment question reader is built last from the shared
' question list plus any saved answers.
Imports Tormevo.ProxyService
Imports Tormevo.Model
Imports Microsoft.Practices.Composite.Events
Imports Tormevo.Common.WebServices
Imports MVM = Tormevo.Model
Imports System.Linq.Expressions
Imports System.Collections.ObjectModel
Imports Tormevo.Framework
Imports System.Collections.Generic
Imports Tormevo.Framework.Extensions.EnumExtensions
Imports Tormevo.Framework.Extensions.EnumerableExtensions
Imports System.Windows.Documents
Partial Public Class Vendor
    Inherits ViewModelBase
    Implements ISavable
    Implements IOverrideShowVendorHeader
#Region "Properties"

    ''' <summary>
    ''' Assumes m_VendorModel, m_VendorOperationModel, m_VendorHoursOfOperations and
    ''' m_VendorAuthorizationToModify are all set; each is read without a null check.
    ''' </summary>
    Private Sub SetValues()
        Me.ID = Me.m_VendorModel.ID
        Me.Name = Me.m_VendorModel.Name

        ' Written to the backing field rather than the property, which is why SNAPID change
        ' notices are raised explicitly further down.
        Me.m_SNAPID = Me.m_VendorModel.VendorSNAPId
        Me.StateTaxID = Me.m_VendorModel.StateTaxId
        Me.FoodPermitNumber = Me.m_VendorModel.FoodPermitNumber
        Me.FederalTaxID = Me.m_VendorModel.FederalTaxId
        ' Single throws when no store type, or more than one, has the model's ID, so a vendor
        ' whose store type is missing from ConfigurationVM.VendorStoreTypes fails to load here.
        Me.StoreType = ConfigurationVM.VendorStoreTypes.Where(Function(d) d.ID = m_VendorModel.VendorStoreTypeID).Single()

        ' Despite its name, isPharmacy is True when the store type is anything other than
        ' "Pharmacy". For example, a "Grocery" store gets IsSnapIDRequired = True, and a
        ' "Pharmacy" store gets False.
        Dim isPharmacy As Boolean = Me.StoreType Is Nothing OrElse Me.StoreType.Name <> "Pharmacy"
        If isPharmacy Then
            Me.IsSnapIDRequired = True
        Else
            Me.IsSnapIDRequired = False
        End If
        ' Notifies bindings for both the flag and the SNAP ID, so validation tied to either is
        ' re-evaluated.
        Me.RaisePropertyChanged("IsSnapIDRequired", "SNAPID")
        ' As with the store type, Single throws unless exactly one ownership type matches the
        ' model's ID.
        Me.OwnershipType = ConfigurationVM.VendorOwnershipTypes.Where(Function(d) d.ID = m_VendorModel.VendorOwnershipTypeID).Single()

        ' Corporate ownership shows the parent selector and makes the federal tax ID required; any
        ' other ownership hides the selector and drops that requirement.
        If OwnershipType.IsCorporate Then
            Me.VendorParentVisible = True
            Me.SelectedVendorParent = Me.m_VendorModel.VendorParentID
            Me.IsUnderCorporateOwnership = True
            Me.FedIDRequired = True
        Else
            Me.FedIDRequired = False
            Me.VendorParentVisible = False
            Me.IsUnderCorporateOwnership = False
        End If

        ' The parent ID is copied for every ownership type, so a non-corporate vendor still
        ' carries its stored parent even while the selector is hidden.
        Me.SelectedVendorParent = Me.m_VendorModel.VendorParentID
        Me.VendorSortField = Me.m_VendorModel.VendorSortField

        If Not IsNothing(m_VendorModel.LocalAgencyID) Then
            ' Runs only when the model has a local agency ID; Single then requires exactly one
            ' matching entry in LocalAgencies.
            Me.SelectedLocalAgency = Me.LocalAgencies.Where(Function(d) d.ID = CInt(Me.m_VendorModel.LocalAgencyID)).Single()
        End If
        Me.PhysicalAddressVM = New AddressControlVM(Me.m_VendorModel.CurrentPhysicalAddress, AddressType.Physical, True)
        ' Removing before adding keeps at most one subscription of this handler on the control.
        ' Print-label clicks from the physical address then reach OnPrintPhysicalAddress.
        RemoveHandler Me.PhysicalAddressVM.PrintMailingLabelButtonClicked, AddressOf Me.OnPrintPhysicalAddress
        AddHandler Me.PhysicalAddressVM.PrintMailingLabelButtonClicked, AddressOf Me.OnPrintPhysicalAddress

        ' When the mailing address matches the physical one, the control is still created, with no
        ' address. MailingAddress is therefore never Nothing, which the handler wiring below
        ' relies on.
        If Me.m_VendorModel.IsMailingAddressDifferent = True Then
            Me.IsMailingAddressDifferent = True
            Me.MailingAddress = New AddressControlVM(Me.m_VendorModel.MailingAddress, AddressType.Mailing, True)
        Else
            Me.IsMailingAddressDifferent = False
            Me.MailingAddress = New AddressControlVM(Nothing, AddressType.Mailing, True)
        End If
        RemoveHandler Me.MailingAddress.PrintMailingLabelButtonClicked, AddressOf Me.OnPrintMailingAddress
        AddHandler Me.MailingAddress.PrintMailingLabelButtonClicked, AddressOf Me.OnPrintMailingAddress

        ' Phone and fax are optional; when either is missing, its ID and number fields keep
        ' whatever they held before this call.
        If Not IsNothing(Me.m_VendorModel.Phone) Then
            Me.m_PhoneID = Me.m_VendorModel.Phone.ID
            Me.m_Phone = Me.m_VendorModel.Phone.Number
        End If

        If Not IsNothing(Me.m_VendorModel.FaxNumber) Then
            Me.m_FaxID = Me.m_VendorModel.FaxNumber.ID
            Me.m_Fax = Me.m_VendorModel.FaxNumber.Number
        End If

        ' Each contact must have a Person, a Phone and a non-null IsPrimary, or this loop throws.
        ' Contacts are appended, so VendorContacts is expected to be empty beforehand.
        For Each vcp As Model.VendorContactPerson In Me.m_VendorModel.VendorContactPersons

            Dim vcpVM As New VendorContactPerson(vcp, Me)

            vcpVM.ID = vcp.ID
            ' The ID is set on the wrapper and on its underlying model alike, so both carry the
            ' stored contact ID.
            vcpVM.VendorContactPersonModel.ID = vcp.ID
            vcpVM.PersonID = vcp.Person.ID
            vcpVM.FirstName = vcp.Person.FirstName
            vcpVM.LastName = vcp.Person.LastName
            vcpVM.EmailAddress = vcp.Person.EmailAddress
            vcpVM.IsPrimaryContact = vcp.IsPrimary.Value
            vcpVM.Phone = vcp.Phone.Number
            vcpVM.PhoneID = vcp.Phone.ID
            vcpVM.Title = vcp.Title
            Me.VendorContacts.Add(vcpVM)

        Next
        Me.IsOwnershipTypeEnabled = True
        ' Every owner from the model lands in exactly one list: active owners go to VendorOwners
        ' and inactive ones to InActiveVendorOwners.
        For Each o As Model.VendorOwner In Me.m_VendorModel.VendorOwners

            Dim ownerVM As VendorOwner = New VendorOwner(Me)
            ownerVM.ID = o.ID
            ownerVM.PersonID = o.Person.ID
            ownerVM.FirstName = o.Person.FirstName
            ownerVM.LastName = o.Person.LastName
            ownerVM.EmailAddress = o.Person.EmailAddress
            ownerVM.PhoneNumber = o.Phone.Number
            ownerVM.PhoneID = o.Phone.ID
            ownerVM.PercentOwned = o.PercentOwned
            ownerVM.IsActive = o.IsActive
            ownerVM.CreatedDate = o.CreatedDate
            ' A residential address control is built only when the owner has an address with a
            ' first street line. Otherwise ResidentialAddress keeps whatever the VendorOwner
            ' constructor gave it.
            If Not IsNothing(o.Address) Then
                If Not IsNothing(o.Address.StreetAddress1) Then
                    ownerVM.ResidentialAddress = New AddressControlVM(o.Address, AddressType.Physical, False)
                End If
            End If
            If ownerVM.IsActive Then
                Me.VendorOwners.Add(ownerVM)
            Else
                Me.InActiveVendorOwners.Add(ownerVM)

            End If
        Next

        'Get Sum Of Total Percent Owned
        If Me.m_VendorStatus > 0 Then
            ' Sums only active owners. For example, active owners at 60 and 40 plus an inactive
            ' one at 25 yield "100%". When m_VendorStatus is not positive, TotalPercentOwned is
            ' left untouched.
            Dim totalPercent As Integer = 0
            For Each owner As VendorOwner In VendorOwners
                totalPercent = totalPercent + owner.PercentOwned
            Next
            TotalPercentOwned = totalPercent.ToString() + "%"
        End If

        Me.VendorOperations.ID = Me.m_VendorOperationModel.ID
        Me.VendorOperations.NumberOfRegisters = Me.m_VendorOperationModel.NumberOfRegisters
        Me.VendorOperations.SquareFootage = Me.m_VendorOperationModel.SquareFootage
        Me.VendorOperations.SalesYear = Me.m_VendorOperationModel.SalesYear

        If Me.m_VendorOperationModel.ShoppingRadius.HasValue Then
            ' A zero radius stays 0. Any other value is rounded to two places away from zero, so
            ' 2.345 becomes 2.35.
            Me.VendorOperations.NormalShoppingRadius = If(Me.m_VendorOperationModel.ShoppingRadius = 0, 0, Math.Round(CDec(Me.m_VendorOperationModel.ShoppingRadius.Value), 2, MidpointRounding.AwayFromZero))
        End If

        If Not IsNothing(Me.m_VendorOperationModel.ActualSNAPSales) Then
            ' Each sales figure is copied only when present and is rounded to two places away from
            ' zero. For example, 1234.565 becomes 1234.57, where the default banker's rounding
            ' would give 1234.56.
            Me.VendorOperations.SNAPSalesActual = Math.Round(Me.m_VendorOperationModel.ActualSNAPSales.Value, 2, MidpointRounding.AwayFromZero)
        End If

        If Not IsNothing(Me.m_VendorOperationModel.ProjectedSNAPSales) Then
            Me.VendorOperations.SNAPSalesProjected = Math.Round(Me.m_VendorOperationModel.ProjectedSNAPSales.Value, 2, MidpointRounding.AwayFromZero)
        End If

        If Not IsNothing(Me.m_VendorOperationModel.ActualTotalSales) Then
            Me.VendorOperations.FoodSalesActual = Math.Round(Me.m_VendorOperationModel.ActualTotalSales.Value, 2, MidpointRounding.AwayFromZero)
        End If

        If Not IsNothing(Me.m_VendorOperationModel.ProjectedTotalSales) Then
            Me.VendorOperations.FoodSalesProjected = Math.Round(Me.m_VendorOperationModel.ProjectedTotalSales.Value, 2, MidpointRounding.AwayFromZero)
        End If

        ' Actual figures are shown by default.
        Me.IsActualVisible = True
        Me.IsProjectedVisible = False

        ' The view switches to projected figures only when the actual pair is incomplete and at
        ' least one projected figure exists. For example, with actual SNAP set, actual total
        ' missing and projected SNAP set, the projected view is shown. With no actual and no
        ' projected figures, the actual view stays. Exactly one of the two flags ends up True.
        If Not (Me.m_VendorOperationModel.ActualSNAPSales.HasValue AndAlso Me.m_VendorOperationModel.ActualTotalSales.HasValue) AndAlso (Me.m_VendorOperationModel.ProjectedSNAPSales.HasValue OrElse Me.m_VendorOperationModel.ProjectedTotalSales.HasValue) Then
            Me.IsActualVisible = False
            Me.IsProjectedVisible = True
        End If

        Me.VendorOperations.OtherFormulaSource = Me.m_VendorOperationModel.SecondaryFormulaSupplier

        ' The raw supplier ID is kept even when no matching supplier object is found below.
        Me.SelectedFormulaSupplierID = Me.m_VendorOperationModel.FormulaSupplierID
        If Me.m_VendorOperationModel.FormulaSupplierID.HasValue Then
            ' SingleOrDefault leaves SelectedFormulaSupplier as Nothing when the ID is absent from
            ' FormulaSuppliers, but it throws if the ID appears twice.
            SelectedFormulaSupplier = Me.FormulaSuppliers.Where(Function(sup) sup.ID = m_VendorOperationModel.FormulaSupplierID.Value).Select(Function(m) m).SingleOrDefault()
        End If

        Me.SelectedGrocerySupplierID = Me.m_VendorOperationModel.GrocerySupplierID
        If Me.m_VendorOperationModel.GrocerySupplierID.HasValue Then
            ' The same lookup as the formula supplier, this time against GrocerySuppliers.
            SelectedGrocerySupplier = Me.GrocerySuppliers.Where(Function(sup) sup.ID = m_VendorOperationModel.GrocerySupplierID).Select(Function(m) m).SingleOrDefault()
        End If

        Me.VendorOperations.HasScanner = Me.m_VendorOperationModel.HasScanningCapability
        Me.VendorOperations.EWICCapable = Me.m_VendorOperationModel.HasWICScanningCapability
        ' The two nullable flags are copied only when set; otherwise VendorOperations keeps its
        ' current values.
        If Me.m_VendorOperationModel.IsCompliantWithUnemployment.HasValue Then
            Me.VendorOperations.UnemploymentCompliant = Me.m_VendorOperationModel.IsCompliantWithUnemployment.Value
        End If

        If Me.m_VendorOperationModel.WICSalesMoreThan50Percent.HasValue Then
            Me.VendorOperations.WICSalesMoreThan50Percent = Me.m_VendorOperationModel.WICSalesMoreThan50Percent.Value
        End If

        ' The dirty flag is reset at this point. The three assignments after it run after the
        ' reset.
        Me.VendorOperations.PageIsDirty = False
        Me.VendorOperations.IsAuthorizedByOtherStates = Me.m_VendorOperationModel.IsAuthorizedByOtherStates
        Me.VendorOperations.OtherGrocerySource = Me.m_VendorOperationModel.SecondaryGrocerySupplier
        Me.VendorOperations.VendorOperationModel = Me.m_VendorOperationModel
        ' Starts True and is cleared by any record that is not twenty-four hours. With no hour
        ' records at all, it stays True and TwentyFourHours is set.
        Dim allTwentyFourHour As Boolean = True
        For Each hoo As Model.HoursOfOperation In m_VendorHoursOfOperations
            ' This check runs before the day switch, so a record whose DayOfWeek falls outside 0
            ' to 6 still counts toward the all-day result, even though the Case Else ignores it.
            If hoo.TwentyFourHour = False Then
                allTwentyFourHour = False
            End If
            ' DayOfWeek runs from 0 for Sunday to 6 for Saturday. If two records share a day, the
            ' later one overwrites the earlier.
            Select Case hoo.DayOfWeek
                Case 0 'Sunday
                    Me.SundayHoursOfOperation.ID = hoo.ID
                    Me.SundayHoursOfOperation.Closed = hoo.Closed
                    Me.SundayHoursOfOperation.TwentyFourHours = hoo.TwentyFourHour
                    ' Start and end hours are copied only when present, so a missing time leaves
                    ' that day's existing hour as it was.
                    If hoo.StartTime.HasValue Then
                        Me.SundayHoursOfOperation.StartTimeHour = CInt(hoo.StartTime)
                    End If
                    If hoo.EndTime.HasValue Then
                        Me.SundayHoursOfOperation.EndTimeHour = CInt(hoo.EndTime)
                    End If
                    ' A closed or all-day day has its hour pickers disabled. HoursEnabled is never
                    ' set back to True here. The same rule is repeated for each day below.
                    If (Me.SundayHoursOfOperation.Closed Or Me.SundayHoursOfOperation.TwentyFourHours) Then
                        Me.SundayHoursOfOperation.HoursEnabled = False
                    End If
                Case 1 ' Monday
                    Me.MondayHoursOfOperation.ID = hoo.ID
                    Me.MondayHoursOfOperation.Closed = hoo.Closed
                    Me.MondayHoursOfOperation.TwentyFourHours = hoo.TwentyFourHour
                    If hoo.StartTime.HasValue Then
                        Me.MondayHoursOfOperation.StartTimeHour = CInt(hoo.StartTime)
                    End If
                    If hoo.EndTime.HasValue Then
                        Me.MondayHoursOfOperation.EndTimeHour = CInt(hoo.EndTime)
                    End If
                    If (Me.MondayHoursOfOperation.Closed Or Me.MondayHoursOfOperation.TwentyFourHours) Then
                        Me.MondayHoursOfOperation.HoursEnabled = False
                    End If
                Case 2 'Tuesday
                    Me.TuesdayHoursOfOperation.ID = hoo.ID
                    Me.TuesdayHoursOfOperation.Closed = hoo.Closed
                    Me.TuesdayHoursOfOperation.TwentyFourHours = hoo.TwentyFourHour
                    If hoo.StartTime.HasValue Then
                        Me.TuesdayHoursOfOperation.StartTimeHour = CInt(hoo.StartTime)
                    End If
                    If hoo.EndTime.HasValue Then
                        Me.TuesdayHoursOfOperation.EndTimeHour = CInt(hoo.EndTime)
                    End If
                    If (Me.TuesdayHoursOfOperation.Closed Or Me.TuesdayHoursOfOperation.TwentyFourHours) Then
                        Me.TuesdayHoursOfOperation.HoursEnabled = False
                    End If
                Case 3 'Wednesday
                    Me.WednesdayHoursOfOperation.ID = hoo.ID
                    Me.WednesdayHoursOfOperation.Closed = hoo.Closed
                    Me.WednesdayHoursOfOperation.TwentyFourHours = hoo.TwentyFourHour
                    If hoo.StartTime.HasValue Then
                        Me.WednesdayHoursOfOperation.StartTimeHour = CInt(hoo.StartTime)
                    End If
                    If hoo.EndTime.HasValue Then
                        Me.WednesdayHoursOfOperation.EndTimeHour = CInt(hoo.EndTime)
                    End If
                    If (Me.WednesdayHoursOfOperation.Closed Or Me.WednesdayHoursOfOperation.TwentyFourHours) Then
                        Me.WednesdayHoursOfOperation.HoursEnabled = False
                    End If
                Case 4 'Thursday
                    Me.ThursdayHoursOfOperation.ID = hoo.ID
                    Me.ThursdayHoursOfOperation.Closed = hoo.Closed
                    Me.ThursdayHoursOfOperation.TwentyFourHours = hoo.TwentyFourHour
                    If hoo.StartTime.HasValue Then
                        Me.ThursdayHoursOfOperation.StartTimeHour = CInt(hoo.StartTime)
                    End If
                    If hoo.EndTime.HasValue Then
                        Me.ThursdayHoursOfOperation.EndTimeHour = CInt(hoo.EndTime)
                    End If
                    If (Me.ThursdayHoursOfOperation.Closed Or Me.ThursdayHoursOfOperation.TwentyFourHours) Then
                        Me.ThursdayHoursOfOperation.HoursEnabled = False
                    End If
                Case 5 'Friday
                    Me.FridayHoursOfOperation.ID = hoo.ID
                    Me.FridayHoursOfOperation.Closed = hoo.Closed
                    Me.FridayHoursOfOperation.TwentyFourHours = hoo.TwentyFourHour
                    If hoo.StartTime.HasValue Then
                        Me.FridayHoursOfOperation.StartTimeHour = CInt(hoo.StartTime)
                    End If
                    If hoo.EndTime.HasValue Then
                        Me.FridayHoursOfOperation.EndTimeHour = CInt(hoo.EndTime)
                    End If
                    If (Me.FridayHoursOfOperation.Closed Or Me.FridayHoursOfOperation.TwentyFourHours) Then
                        Me.FridayHoursOfOperation.HoursEnabled = False
                    End If
                Case 6 'Saturday
                    Me.SaturdayHoursOfOperation.ID = hoo.ID
                    Me.SaturdayHoursOfOperation.Closed = hoo.Closed
                    Me.SaturdayHoursOfOperation.TwentyFourHours = hoo.TwentyFourHour
                    If hoo.StartTime.HasValue Then
                        Me.SaturdayHoursOfOperation.StartTimeHour = CInt(hoo.StartTime)
                    End If
                    If hoo.EndTime.HasValue Then
                        Me.SaturdayHoursOfOperation.EndTimeHour = CInt(hoo.EndTime)
                    End If
                    If (Me.SaturdayHoursOfOperation.Closed Or Me.SaturdayHoursOfOperation.TwentyFourHours) Then
                        Me.SaturdayHoursOfOperation.HoursEnabled = False
                    End If
                Case Else
            End Select
        Next
        ' TwentyFourHours is only ever set to True here. When any day is not all-day, it keeps its
        ' previous value.
        If allTwentyFourHour = True Then
            Me.TwentyFourHours = True
        End If

        Dim questions As List(Of AssessmentQuestion) = Nothing
        ' The question list comes from a shared call on Model.VendorAuthorization, not from this
        ' vendor's data.
        questions = Model.VendorAuthorization.GetVendorAssessmentQuestions()
        ' The Count() result is used as a Boolean, so an empty list counts as False and skips
        ' building the reader. m_QuestionList then keeps its prior value.
        If Not questions Is Nothing AndAlso questions.Count() Then

            Dim answers As List(Of AssessmentAnswer) = Me.m_VendorAuthorizationToModify.AssessmentAnswers
            ' Saved answers come from the authorization being modified. When there are none, the
            ' reader is built from the questions alone.
            If Not answers Is Nothing AndAlso answers.Count() Then
                Me.m_QuestionList = New QuestionFlowDocumentReader(questions, answers)
            Else
                Me.m_QuestionList = New QuestionFlowDocumentReader(questions)
            End If
            ' A new reader is created on each call, and its property changes are routed to
            ' OnQuestionFlowDocumentReaderPropertyChanged.
            AddHandler Me.m_QuestionList.PropertyChanged, AddressOf Me.OnQuestionFlowDocumentReaderPropertyChanged
        End If

        If Me.m_VendorModel.DoNotContact IsNot Nothing Then
            ' The flag is copied only when the model has a value, and it goes to the
            ' m_DoNotContact field.
            Me.m_DoNotContact = Me.m_VendorModel.DoNotContact.Value
        End If

        ' Raised again at the end, after every later assignment has run, so bindings read the
        ' final SNAP ID.
        Me.RaisePropertyChanged("SNAPID")
    End Sub
#End Region

#Region "Authorization Properties"


#End Region

#Region " Display Object "


    ''' <summary>
    ''' Vendor.FedIDRequired Property Required False
    ''' </summary>
    Public Property FedIDRequired As System.Boolean

#Region " Address Information "


#End Region

#Region " Vendor Phone Information "

#End Region

#Region "Lookup Properties"

#End Region
#Region " Contacts "

#End Region
#Region " Owners "

#End Region

#Region " Operations "

    ''' <summary>
    ''' Store.HoursOfOperation Property Required True
    ''' </summary>
    Public Property TwentyFourHours As Boolean

    ''' <summary>
    ''' Store.HoursOfOperation Property Required True
    ''' </summary>
    Public Property SundayHoursOfOperation As VendorHoursOfOperation

    ''' <summary>
    ''' Store.HoursOfOperation Property Required True
    ''' </summary>
    Public Property MondayHoursOfOperation As VendorHoursOfOperation

    ''' <summary>
    ''' Store.HoursOfOperation Property Required True
    ''' </summary>
    Public Property TuesdayHoursOfOperation As VendorHoursOfOperation

    ''' <summary>
    ''' Store.HoursOfOperation Property Required True
    ''' </summary>
    Public Property WednesdayHoursOfOperation As VendorHoursOfOperation

    ''' <summary>
    ''' Store.HoursOfOperation Property Required True
    ''' </summary>
    Public Property ThursdayHoursOfOperation As VendorHoursOfOperation

    ''' <summary>
    ''' Store.HoursOfOperation Property Required True
    ''' </summary>
    Public Property FridayHoursOfOperation As VendorHoursOfOperation

    ''' <summary>
    ''' Store.HoursOfOperation Property Required True
    ''' </summary>
    Public Property SaturdayHoursOfOperation As VendorHoursOfOperation

    ''' <summary>
    ''' Set by SetValues; after that call, it is the opposite of IsProjectedVisible.
    ''' </summary>
    Public Property IsActualVisible As Boolean

    Public Property IsProjectedVisible As Boolean

#End Region

#End Region

    ''' <summary>
    ''' An auto-property. SetValues does not assign it; the model's flag is written to
    ''' m_DoNotContact instead.
    ''' </summary>
    Public Property DoNotContact As Boolean

End Class
