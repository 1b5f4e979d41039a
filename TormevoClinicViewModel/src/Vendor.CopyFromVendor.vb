' Copies a vendor's identity, store and ownership settings, addresses, phone and fax, operations
' figures, weekly hours and flags from another Vendor instance into this one. It also works out
' screen state from those values: which fields are required, visible or enabled. Contacts and
' owners are built from this instance's own vendor model rather than from the source. Assessment
' questions come from a shared lookup, but only while an authorization is being modified. Answer
' changes in the question reader flow back through a handler that marks the page dirty. Several
' flags are copied in one direction only, so a value already set here can outlast the copy.
Imports System.Windows
Imports Tormevo.Model
Imports System.Collections.Generic
Imports System.Windows.Xps.Packaging
Imports System.Printing
Imports System.Windows.Xps.Serialization
Imports System.Windows.Documents
Imports System.IO.Packaging

Partial Public Class Vendor
    Inherits ViewModelBase
    Implements ISavable
    Implements IOverrideShowVendorHeader

    ''' <summary>
    ''' Copies field by field into this instance's existing child objects (VendorOperations and the
    ''' seven day-hour objects), so those objects must already exist. The address view models are
    ''' the exception and are rebuilt.
    ''' </summary>
    Private Sub CopyValuesFromVendor(ByVal _VenderInfo As Vendor)

        ID = _VenderInfo.ID
        Name = _VenderInfo.Name
        ' SNAPID is written to its backing field, so no setter logic or notification runs here;
        ' the notification is raised at the end of the SNAP block.
        m_SNAPID = _VenderInfo.SNAPID
        StateTaxID = _VenderInfo.StateTaxID
        FoodPermitNumber = _VenderInfo.FoodPermitNumber
        FederalTaxID = _VenderInfo.FederalTaxID

        ' Determine whether the SNAP id is required.
        Me.StoreType = ConfigurationVM.VendorStoreTypes.Where(Function(x) x.ID = _VenderInfo.StoreTypeId).Single
        ' The lookup above uses Single, so it throws unless exactly one store type has the
        ' source's id. Only a type named exactly "Pharmacy" drops the SNAP ID requirement; every
        ' other type keeps it.
        If Me.StoreType IsNot Nothing AndAlso Me.StoreType.Name = "Pharmacy" Then
            Me.IsSnapIDRequired = False
        Else
            Me.IsSnapIDRequired = True
        End If

        ' Both names are announced because the required flag changed and SNAPID was set without
        ' its setter.
        RaisePropertyChanged("IsSnapIDRequired", "SNAPID")

        ' Determine whether only the Corporate parent option is shown.
        Me.OwnershipType = ConfigurationVM.VendorOwnershipTypes.Where(Function(x) x.ID = _VenderInfo.OwnershipTypeId).Single
        ' The ownership lookup above also uses Single, and the ownership choice is enabled
        ' whatever type is found.
        Me.IsOwnershipTypeEnabled = True
        ' For a non-corporate type the parent selector is hidden, but SelectedVendorParent is not
        ' cleared, so any earlier selection stays in place.
        If Me.OwnershipType.IsCorporate Then
            Me.VendorParentVisible = True
            Me.SelectedVendorParent = _VenderInfo.SelectedVendorParent
            Me.IsUnderCorporateOwnership = True
            Me.FedIDRequired = True
        Else
            Me.FedIDRequired = False
            Me.VendorParentVisible = False
            Me.IsUnderCorporateOwnership = False
        End If

        Me.VendorSortField = _VenderInfo.VendorSortField
        ' A source without a local agency leaves the current selection unchanged rather than
        ' clearing it.
        If _VenderInfo.SelectedLocalAgency IsNot Nothing Then Me.SelectedLocalAgency = _VenderInfo.SelectedLocalAgency
        ' The physical address is rebuilt from the source's Address, so later edits to it do not
        ' reach the source's address view model.
        Me.PhysicalAddressVM = New AddressControlVM(_VenderInfo.PhysicalAddressVM.Address, AddressType.Physical, True)
        'To avoid multiple PrintMailingLabelButtonClicked events firing
        RemoveHandler Me.PhysicalAddressVM.PrintMailingLabelButtonClicked, AddressOf OnPrintPhysicalAddress
        AddHandler Me.PhysicalAddressVM.PrintMailingLabelButtonClicked, AddressOf OnPrintPhysicalAddress

        ' When the source uses one address for both, the mailing view model is still created,
        ' empty, so the handler wiring below always has an object.
        If _VenderInfo.IsMailingAddressDifferent Then
            Me.IsMailingAddressDifferent = True
            Me.MailingAddress = New AddressControlVM(_VenderInfo.MailingAddress.Address, AddressType.Mailing, True)
        Else
            Me.IsMailingAddressDifferent = False
            Me.MailingAddress = New AddressControlVM(Nothing, AddressType.Mailing, True)
        End If
        'To avoid multiple PrintMailingLabelButtonClicked events firing
        RemoveHandler Me.MailingAddress.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
        AddHandler Me.MailingAddress.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress

        ' Phone and fax are copied only when present, so a missing value keeps the current
        ' one. Fax goes to the field, so its change notification is raised directly.
        If IsNothing(_VenderInfo.Phone) = False Then
            Me.PhoneID = _VenderInfo.PhoneID
            Me.Phone = _VenderInfo.Phone
        End If

        If IsNothing(_VenderInfo.Fax) = False Then
            Me.FaxID = _VenderInfo.FaxID
            m_Fax = _VenderInfo.Fax
            RaisePropertyChanged("Fax")
        End If

        'load contact persons
        If m_VendorModel IsNot Nothing Then
            ' Contacts come from this instance's m_VendorModel, not from the source. Nothing
            ' clears VendorContacts or the owner lists first, so each call appends another set.
            ' Each contact needs a non-null Person and Phone, or the member reads throw.
            For Each contact As Model.VendorContactPerson In m_VendorModel.VendorContactPersons
                Dim vendorContact As New VendorContactPerson(contact, Me)
                vendorContact.ID = contact.ID
                ' The ID is set on both the view model and its wrapped model so the two agree.
                vendorContact.VendorContactPersonModel.ID = contact.ID
                vendorContact.PersonID = contact.Person.ID
                vendorContact.FirstName = contact.Person.FirstName
                vendorContact.LastName = contact.Person.LastName
                vendorContact.EmailAddress = contact.Person.EmailAddress
                vendorContact.IsPrimaryContact = contact.IsPrimary
                vendorContact.Phone = contact.Phone.Number
                vendorContact.PhoneID = contact.Phone.ID
                vendorContact.Title = contact.Title
                Me.VendorContacts.Add(vendorContact)
            Next
            ' Owners also need a non-null Person and Phone, and all of them are split between
            ' active and inactive lists below.
            For Each vOwner As Model.VendorOwner In m_VendorModel.VendorOwners
                Dim v As New VendorOwner(Me)
                v.ID = vOwner.ID
                v.PersonID = vOwner.Person.ID
                v.FirstName = vOwner.Person.FirstName
                v.LastName = vOwner.Person.LastName
                v.EmailAddress = vOwner.Person.EmailAddress
                v.PhoneNumber = vOwner.Phone.Number
                v.PhoneID = vOwner.Phone.ID
                v.PercentOwned = vOwner.PercentOwned
                v.IsActive = vOwner.IsActive
                'Address
                v.CreatedDate = vOwner.CreatedDate
                ' A residential address view model is made only when the address and its first
                ' street line both exist; otherwise ResidentialAddress keeps whatever the new
                ' owner has.
                If IsNothing(vOwner.Address) = False Then
                    If IsNothing(vOwner.Address.StreetAddress1) = False Then
                        v.ResidentialAddress = New AddressControlVM(vOwner.Address, AddressType.Physical, False)
                    End If
                End If
                If v.IsActive Then
                    Me.VendorOwners.Add(v)
                Else
                    Me.InActiveVendorOwners.Add(v)
                End If
            Next
        End If

        ' The total counts active owners only and is skipped while m_VendorStatus is zero or less.
        ' For example, active owners at 60 and 25 with an inactive one at 15 give "85%".
        If m_VendorStatus > 0 Then
            Dim totalOwned As Integer = 0
            For Each owner As VendorOwner In Me.VendorOwners
                totalOwned += owner.PercentOwned
            Next
            Me.TotalPercentOwned = String.Concat(totalOwned.ToString(), "%")
        End If

        With (_VenderInfo.VendorOperations)
            Me.VendorOperations.ID = .ID
            Me.VendorOperations.NumberOfRegisters = .NumberOfRegisters
            Me.VendorOperations.SquareFootage = .SquareFootage
            Me.VendorOperations.SalesYear = .SalesYear
            ' The radius is copied only when positive, so zero or negative leaves the current
            ' value. It is rounded to two places with halves away from zero, so 2.345 becomes
            ' 2.35.
            If .NormalShoppingRadius > 0 Then
                Me.VendorOperations.NormalShoppingRadius = (If(.NormalShoppingRadius <> 0, Math.Round(.NormalShoppingRadius, 2, MidpointRounding.AwayFromZero), 0D))
            End If


            ' Each sales figure is copied, rounded the same way, only when the source has a value;
            ' a missing figure leaves the current one in place.
            If IsNothing(.SNAPSalesActual) = False Then
                Me.VendorOperations.SNAPSalesActual = Math.Round(.SNAPSalesActual.GetValueOrDefault(), 2, MidpointRounding.AwayFromZero)
            End If
            If IsNothing(.SNAPSalesProjected) = False Then
                Me.VendorOperations.SNAPSalesProjected = Math.Round(.SNAPSalesProjected.GetValueOrDefault(), 2, MidpointRounding.AwayFromZero)
            End If
            If IsNothing(.FoodSalesActual) = False Then
                Me.VendorOperations.FoodSalesActual = Math.Round(.FoodSalesActual.GetValueOrDefault(), 2, MidpointRounding.AwayFromZero)
            End If
            If IsNothing(.FoodSalesProjected) = False Then
                Me.VendorOperations.FoodSalesProjected = Math.Round(.FoodSalesProjected.GetValueOrDefault(), 2, MidpointRounding.AwayFromZero)
            End If

            Me.IsActualVisible = True
            Me.IsProjectedVisible = False

            ' Actual figures are shown unless at least one actual is missing and at least one
            ' projection exists. For example, no actual SNAP sales plus a projected SNAP figure
            ' shows projections, while all four missing keeps actuals shown.
            If ((.SNAPSalesActual Is Nothing) OrElse (.FoodSalesActual Is Nothing)) AndAlso ((.SNAPSalesProjected IsNot Nothing) OrElse (.FoodSalesProjected IsNot Nothing)) Then
                Me.IsActualVisible = False
                Me.IsProjectedVisible = True
            End If

            Me.VendorOperations.OtherFormulaSource = .OtherFormulaSource

            Me.SelectedFormulaSupplierID = _VenderInfo.SelectedFormulaSupplierID
            ' SingleOrDefault gives Nothing when no formula supplier has the id, and throws if
            ' more than one does. The id itself is kept either way.
            If _VenderInfo.SelectedFormulaSupplierID IsNot Nothing Then
                'check if there is a formula supplier with the same ID,
                'and assign the selected one
                Me.SelectedFormulaSupplier =
                    Me.FormulaSuppliers.Where(Function(fs) fs.Id = _VenderInfo.SelectedFormulaSupplierID).Select(Function(formulaSupplier) formulaSupplier).SingleOrDefault()

            End If

            Me.SelectedGrocerySupplierID = _VenderInfo.SelectedGrocerySupplierID
            ' The grocery supplier is matched the same way: Nothing when none has the id, an
            ' exception when several do.
            If _VenderInfo.SelectedGrocerySupplierID IsNot Nothing Then
                'check if there is a grocery supplier with the same ID,
                'and assign the selected one
                Me.SelectedGrocerySupplier =
                    Me.GrocerySuppliers.Where(Function(fs) fs.Id = _VenderInfo.SelectedGrocerySupplierID).Select(Function(grocerySupplier) grocerySupplier).SingleOrDefault()

            End If

            Me.VendorOperations.HasScanner = .HasScanner
            Me.VendorOperations.EWICCapable = .EWICCapable

            ' These two flags are copied only when True, so a True already on this instance is not
            ' cleared by a False source.
            If .UnemploymentCompliant = True Then
                Me.VendorOperations.UnemploymentCompliant = .UnemploymentCompliant
            End If

            If .WICSalesMoreThan50Percent = True Then
                Me.VendorOperations.WICSalesMoreThan50Percent = .WICSalesMoreThan50Percent
            End If

            ' The reset marks the copied operations as unchanged; the three assignments after it
            ' run after the reset.
            Me.VendorOperations.PageIsDirty = False
            Me.VendorOperations.IsAuthorizedByOtherStates = .IsAuthorizedByOtherStates
            Me.VendorOperations.OtherGrocerySource = .OtherGrocerySource
            Me.VendorOperations.VendorOperationModel = .VendorOperationModel
        End With

        ' TwentyFourHours moves only from True to False here; a True source leaves the current
        ' value.
        If _VenderInfo.TwentyFourHours = False Then
            Me.TwentyFourHours = False
        End If
        ' Each day copies the same five values. Entry is disabled when the day is closed or open
        ' all day, and is never re-enabled here, so otherwise HoursEnabled keeps its prior value.
        Me.SundayHoursOfOperation.ID = _VenderInfo.SundayHoursOfOperation.ID
        Me.SundayHoursOfOperation.Closed = _VenderInfo.SundayHoursOfOperation.Closed
        Me.SundayHoursOfOperation.TwentyFourHours = _VenderInfo.SundayHoursOfOperation.TwentyFourHours
        Me.SundayHoursOfOperation.StartTime = _VenderInfo.SundayHoursOfOperation.StartTime
        Me.SundayHoursOfOperation.EndTime = _VenderInfo.SundayHoursOfOperation.EndTime
        If (Me.SundayHoursOfOperation.Closed Or Me.SundayHoursOfOperation.TwentyFourHours) Then
            Me.SundayHoursOfOperation.HoursEnabled = False
        End If

        Me.MondayHoursOfOperation.ID = _VenderInfo.MondayHoursOfOperation.ID
        Me.MondayHoursOfOperation.Closed = _VenderInfo.MondayHoursOfOperation.Closed
        Me.MondayHoursOfOperation.TwentyFourHours = _VenderInfo.MondayHoursOfOperation.TwentyFourHours
        Me.MondayHoursOfOperation.StartTime = _VenderInfo.MondayHoursOfOperation.StartTime
        Me.MondayHoursOfOperation.EndTime = _VenderInfo.MondayHoursOfOperation.EndTime
        If (Me.MondayHoursOfOperation.Closed Or Me.MondayHoursOfOperation.TwentyFourHours) Then
            Me.MondayHoursOfOperation.HoursEnabled = False
        End If

        Me.TuesdayHoursOfOperation.ID = _VenderInfo.TuesdayHoursOfOperation.ID
        Me.TuesdayHoursOfOperation.Closed = _VenderInfo.TuesdayHoursOfOperation.Closed
        Me.TuesdayHoursOfOperation.TwentyFourHours = _VenderInfo.TuesdayHoursOfOperation.TwentyFourHours
        Me.TuesdayHoursOfOperation.StartTime = _VenderInfo.TuesdayHoursOfOperation.StartTime
        Me.TuesdayHoursOfOperation.EndTime = _VenderInfo.TuesdayHoursOfOperation.EndTime
        If (Me.TuesdayHoursOfOperation.Closed Or Me.TuesdayHoursOfOperation.TwentyFourHours) Then
            Me.TuesdayHoursOfOperation.HoursEnabled = False
        End If

        Me.WednesdayHoursOfOperation.ID = _VenderInfo.WednesdayHoursOfOperation.ID
        Me.WednesdayHoursOfOperation.Closed = _VenderInfo.WednesdayHoursOfOperation.Closed
        Me.WednesdayHoursOfOperation.TwentyFourHours = _VenderInfo.WednesdayHoursOfOperation.TwentyFourHours
        Me.WednesdayHoursOfOperation.StartTime = _VenderInfo.WednesdayHoursOfOperation.StartTime
        Me.WednesdayHoursOfOperation.EndTime = _VenderInfo.WednesdayHoursOfOperation.EndTime
        If (Me.WednesdayHoursOfOperation.Closed Or Me.WednesdayHoursOfOperation.TwentyFourHours) Then
            Me.WednesdayHoursOfOperation.HoursEnabled = False
        End If

        Me.ThursdayHoursOfOperation.ID = _VenderInfo.ThursdayHoursOfOperation.ID
        Me.ThursdayHoursOfOperation.Closed = _VenderInfo.ThursdayHoursOfOperation.Closed
        Me.ThursdayHoursOfOperation.TwentyFourHours = _VenderInfo.ThursdayHoursOfOperation.TwentyFourHours
        Me.ThursdayHoursOfOperation.StartTime = _VenderInfo.ThursdayHoursOfOperation.StartTime
        Me.ThursdayHoursOfOperation.EndTime = _VenderInfo.ThursdayHoursOfOperation.EndTime
        If (Me.ThursdayHoursOfOperation.Closed Or Me.ThursdayHoursOfOperation.TwentyFourHours) Then
            Me.ThursdayHoursOfOperation.HoursEnabled = False
        End If

        Me.FridayHoursOfOperation.ID = _VenderInfo.FridayHoursOfOperation.ID
        Me.FridayHoursOfOperation.Closed = _VenderInfo.FridayHoursOfOperation.Closed
        Me.FridayHoursOfOperation.TwentyFourHours = _VenderInfo.FridayHoursOfOperation.TwentyFourHours
        Me.FridayHoursOfOperation.StartTime = _VenderInfo.FridayHoursOfOperation.StartTime
        Me.FridayHoursOfOperation.EndTime = _VenderInfo.FridayHoursOfOperation.EndTime
        If (Me.FridayHoursOfOperation.Closed Or Me.FridayHoursOfOperation.TwentyFourHours) Then
            Me.FridayHoursOfOperation.HoursEnabled = False
        End If

        Me.SaturdayHoursOfOperation.ID = _VenderInfo.SaturdayHoursOfOperation.ID
        Me.SaturdayHoursOfOperation.Closed = _VenderInfo.SaturdayHoursOfOperation.Closed
        Me.SaturdayHoursOfOperation.TwentyFourHours = _VenderInfo.SaturdayHoursOfOperation.TwentyFourHours
        Me.SaturdayHoursOfOperation.StartTime = _VenderInfo.SaturdayHoursOfOperation.StartTime
        Me.SaturdayHoursOfOperation.EndTime = _VenderInfo.SaturdayHoursOfOperation.EndTime
        If (Me.SaturdayHoursOfOperation.Closed Or Me.SaturdayHoursOfOperation.TwentyFourHours) Then
            Me.SaturdayHoursOfOperation.HoursEnabled = False
        End If

        'Initialize assessment question page
        If Me.m_VendorAuthorizationToModify IsNot Nothing Then
            ' Questions are loaded only when an authorization is being modified; with none, or an
            ' empty list, m_QuestionList keeps its previous value.
            Dim questions As List(Of AssessmentQuestion) = Nothing
            questions = Model.VendorAuthorization.GetVendorAssessmentQuestions()

            If questions IsNot Nothing AndAlso questions.Count <> 0 Then
                If Me.m_VendorAuthorizationToModify.AssessmentAnswers IsNot Nothing AndAlso Me.m_VendorAuthorizationToModify.AssessmentAnswers.Count <> 0 Then
                    ' Saved answers are passed only when there is at least one, so the reader
                    ' otherwise starts with nothing chosen.
                    m_QuestionList = New QuestionFlowDocumentReader(questions, Me.m_VendorAuthorizationToModify.AssessmentAnswers)
                Else
                    m_QuestionList = New QuestionFlowDocumentReader(questions)
                End If
                ' The handler turns answer changes into an unsaved change of the vendor.
                AddHandler m_QuestionList.PropertyChanged, AddressOf OnQuestionFlowDocumentReaderPropertyChanged
            End If
        End If
        ' DoNotContact is copied only when True, so a source without it does not clear it here.
        If _VenderInfo.DoNotContact Then
            Me.DoNotContact = _VenderInfo.DoNotContact
        End If

        ' SNAPID is announced again after every other value is in place.
        RaisePropertyChanged("SNAPID")

    End Sub


    ''' <summary>The store type of the vendor record, as its model keeps it.</summary>
    Public ReadOnly Property StoreTypeId As Integer
        Get
            ' The copy reads this property on the source to find the store type, so the source's
            ' vendor model must be set.
            Return m_VendorModel.StoreTypeId
        End Get
    End Property

    ''' <summary>The ownership type of the vendor record, as its model keeps it.</summary>
    Public ReadOnly Property OwnershipTypeId As Integer
        Get
            ' The copy reads this property on the source to find the ownership type, which
            ' likewise needs the source's model.
            Return m_VendorModel.OwnershipTypeId
        End Get
    End Property

    ''' <summary>
    ''' A change of the chosen assessment answers is an unsaved change of the vendor.
    ''' </summary>
    Private Sub OnQuestionFlowDocumentReaderPropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        ' Only the SelectedAnswers change dirties the page; any other property change from the
        ' reader is ignored.
        If e.PropertyName = "SelectedAnswers" Then PageIsDirty = True
    End Sub

End Class
