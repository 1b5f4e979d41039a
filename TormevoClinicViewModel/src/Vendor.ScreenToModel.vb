' Copies what the user entered on the vendor screen into the model objects that the view model
' keeps as fields. The single method, CopyValues, writes scalar fields straight onto
' m_VendorModel. It rebuilds the contact list, the two parallel owner lists and the seven daily
' opening-hours rows from the screen collections each time it runs, so the rebuilt lists reflect
' only what is on screen. It fills the operations model in place. As a side effect it saves the
' comment thread first, so the resulting thread ID can be stored on the vendor.
Imports Tormevo.Model

Partial Public Class Vendor
    Inherits ViewModelBase

#Region "Member Variables"

#End Region

#Region "Functions"


    ''' <summary>
    ''' Has no return value; the result is the mutated fields. Several model values are changed only
    ''' when the screen holds something, so an earlier value survives a blank entry: LocalAgencyID,
    ''' mailing address, phone, fax and supplier IDs.
    ''' </summary>
    Private Sub CopyValues()
        m_VendorModel.ID = ID
        m_VendorModel.Name = Name
        m_VendorModel.VendorSnapId = SNAPID
        m_VendorModel.StateTaxId = StateTaxID
        m_VendorModel.FoodPermitNumber = FoodPermitNumber
        m_VendorModel.FederalTaxId = FederalTaxID

        ' StoreType and OwnershipType are dereferenced without a check, so both must be selected
        ' before this runs.
        m_VendorModel.VendorStoreTypeID = StoreType.ID
        m_VendorModel.VendorOwnershipTypeID = OwnershipType.ID
        ' Clears the navigation object so the parent link is carried only by VendorParentID.
        m_VendorModel.VendorParent = Nothing
        m_VendorModel.VendorParentID = SelectedVendorParent
        m_VendorModel.VendorSortField = VendorSortField
        ' A vendor with an ID above 0 takes the screen's Probationable value. A new vendor gets
        ' True only when the system configuration says so. Otherwise the model's current value is
        ' left as it was.
        If ID > 0 Then
            m_VendorModel.Probationable = Probationable
        Else
            If SystemConfiguration.Current.Probationable = True Then
                m_VendorModel.Probationable = True
            End If
        End If
        m_VendorModel.FirstProbationSent = FirstProbationSent
        m_VendorModel.SecondProbationSent = SecondProbationSent
        
        ' With no agency selected, LocalAgencyID keeps its previous value.
        If Not IsNothing(SelectedLocalAgency) Then
            m_VendorModel.LocalAgencyID = SelectedLocalAgency.ID
        End If

        m_VendorModel.CurrentPhysicalAddress = PhysicalAddressVM.Address

        ' When the flag is off, only the flag is cleared and any stored mailing address is left on
        ' the model. When the flag is on but StreetAddress1 is Nothing, nothing is written,
        ' including the flag.
        If IsMailingAddressDifferent = False Then
            m_VendorModel.IsMailingAddressDifferent = False
        Else
            If Not IsNothing(MailingAddress.StreetAddress1) Then
                m_VendorModel.IsMailingAddressDifferent = True
                m_VendorModel.MailingAddress = MailingAddress.Address
                m_VendorModel.MailingAddressID = MailingAddress.Address.ID
            End If
        End If

        ' Len returns 0 for Nothing, so a null or empty phone or fax skips the assignment and the
        ' model keeps its old number. Vendor and contact phones use type 2, while owner phones use
        ' type 1.
        If Len(Phone) > 0 Then m_VendorModel.Phone = New Phone With {.ID = PhoneID, .Number = Phone, .Family = Nothing, .PhoneTypeID = 2}
        If Len(Fax) > 0 Then m_VendorModel.FaxNumber = New Phone With {.ID = FaxID, .Number = Fax, .Family = Nothing, .PhoneTypeID = 2}

        ' Reads m_VendorModel.ID, which was just set from ID, so slot override applies only to
        ' existing vendors. CurrentVendorAuthorization must be non-null here. When no override is
        ' needed, SlotOverrideAuthorized is left untouched.
        If m_VendorModel.ID > 0 Then
            If SlotOverride = True Then
                m_VendorModel.CurrentVendorAuthorization.SlotOverrideRequired = True
                If SlotOverrideChecked = True Then
                    m_VendorModel.CurrentVendorAuthorization.SlotOverrideAuthorized = True
                Else
                    m_VendorModel.CurrentVendorAuthorization.SlotOverrideAuthorized = False
                End If
            Else
                m_VendorModel.CurrentVendorAuthorization.SlotOverrideRequired = False
            End If

        End If

        ' A fresh list replaces the old one, so a contact removed on screen disappears from the
        ' model. Each entry gets new Person and Phone objects carrying the IDs from the screen
        ' row.
        m_VendorModel.VendorContactPersons = New List(Of Model.VendorContactPerson)

        For Each contact In VendorContacts
            Dim modelperson As New Model.VendorContactPerson

            modelperson.ID = contact.ID

            modelperson.Title = contact.Title
            modelperson.IsPrimary = contact.IsPrimaryContact
            modelperson.Person = New Model.Person
            modelperson.Person.ID = contact.PersonID
            modelperson.Person.FirstName = contact.FirstName
            modelperson.Person.LastName = contact.LastName
            modelperson.Person.EmailAddress = contact.EmailAddress
            modelperson.PersonID = contact.PersonID

            modelperson.Phone = New Phone()
            modelperson.Phone.Number = contact.Phone
            modelperson.Phone.PhoneTypeID = 2
            modelperson.Phone.Family = Nothing
            modelperson.Phone.ID = contact.PhoneID
            modelperson.PhoneID = contact.PhoneID
            ' For a new vendor this is the unsaved ID, 0 or less.
            modelperson.VendorID = m_VendorModel.ID
            m_VendorModel.VendorContactPersons.Add(modelperson)


        Next contact

        ' The comment thread is saved before the vendor itself. If the save reports False,
        ' CommentThreadID keeps its previous value.
        Dim saved As Boolean = m_ThreadedCommentsVM.SaveCommentThread(False)
        If saved = True Then
            m_VendorModel.CommentThreadID = ThreadedCommentsVM.CommentThreadID
        End If

        ' The owner list is replaced with a new instance, but the link list is cleared in place,
        ' so any other reference to that list sees the rebuild. Active and inactive owners both
        ' land in both lists. Each link points at the same VendorOwner instance that is added
        ' alongside it.
        m_VendorOwnersModel = New List(Of Model.VendorOwner)
        m_VendorToVendorOwnersModel.Clear()

        For Each owner In VendorOwners
            Dim modelVendorOwner As New Model.VendorOwner
            modelVendorOwner.ID = owner.ID
            modelVendorOwner.Person = New Model.Person
            modelVendorOwner.Person.ID = owner.PersonID
            modelVendorOwner.Person.FirstName = owner.FirstName
            modelVendorOwner.Person.LastName = owner.LastName
            modelVendorOwner.Person.EmailAddress = owner.EmailAddress
            modelVendorOwner.PersonID = owner.PersonID
            modelVendorOwner.Phone = New Phone
            modelVendorOwner.Phone.Number = owner.PhoneNumber
            modelVendorOwner.Phone.ID = owner.PhoneID
            modelVendorOwner.Phone.Family = Nothing
            modelVendorOwner.Phone.PhoneTypeID = 1
            modelVendorOwner.PhoneID = owner.PhoneID
            modelVendorOwner.IsActive = owner.IsActive
            ' PercentOwned is read through .Value, so it must hold a value; an empty nullable
            ' throws InvalidOperationException.
            modelVendorOwner.PercentOwned = owner.PercentOwned.Value
            ' ResidentialAddress is dereferenced here, so it must be non-null for active owners.
            ' The address is copied only when StreetAddress1 is non-empty.
            If Not String.IsNullOrEmpty(owner.ResidentialAddress.StreetAddress1) Then
                modelVendorOwner.Address = owner.ResidentialAddress.Address
            End If

            Dim vtoOwner As New Model.VendorToVendorOwner
            vtoOwner.VendorOwner = modelVendorOwner
            vtoOwner.IsActive = owner.IsActive
            vtoOwner.PercentOwned = owner.PercentOwned.Value
            m_VendorToVendorOwnersModel.Add(vtoOwner)
            m_VendorOwnersModel.Add(modelVendorOwner)

        Next owner

        For Each owner In InActiveVendorOwners
            Dim modelVendorOwner As New Model.VendorOwner
            modelVendorOwner.ID = owner.ID
            modelVendorOwner.Person = New Model.Person
            modelVendorOwner.Person.ID = owner.PersonID
            modelVendorOwner.Person.FirstName = owner.FirstName
            modelVendorOwner.Person.LastName = owner.LastName
            modelVendorOwner.Person.EmailAddress = owner.EmailAddress
            modelVendorOwner.PersonID = owner.PersonID
            modelVendorOwner.Phone = New Phone
            modelVendorOwner.Phone.Number = owner.PhoneNumber
            modelVendorOwner.Phone.ID = owner.PhoneID
            modelVendorOwner.Phone.Family = Nothing
            modelVendorOwner.Phone.PhoneTypeID = 1
            modelVendorOwner.PhoneID = owner.PhoneID
            modelVendorOwner.IsActive = owner.IsActive
            ' Inactive owners get their address whenever ResidentialAddress exists, even with a
            ' blank street. Their percentage is set only on the link object, not on the owner.
            If Not IsNothing(owner.ResidentialAddress) Then modelVendorOwner.Address = owner.ResidentialAddress.Address

            Dim vtoOwner As New Model.VendorToVendorOwner
            vtoOwner.VendorOwner = modelVendorOwner
            vtoOwner.PercentOwned = owner.PercentOwned.Value
            vtoOwner.IsActive = owner.IsActive
            m_VendorToVendorOwnersModel.Add(vtoOwner)
            m_VendorOwnersModel.Add(modelVendorOwner)
        Next owner

        'move vendor operations properties here
        If Not Me.VendorOperations.VendorOperationModel Is Nothing Then
            ' When the screen's operations object carries a model, that instance is adopted and
            ' filled. Otherwise the existing m_VendorOperationModel is updated.
            m_VendorOperationModel = Me.VendorOperations.VendorOperationModel
        End If

        With m_VendorOperationModel
            ' The ID comes from the m_VendorOperations field, while the other values are read
            ' through the VendorOperations property.
            .ID = m_VendorOperations.ID

            .NumberOfRegisters = Me.VendorOperations.NumberOfRegisters
            .SquareFootage = Me.VendorOperations.SquareFootage
            ' A radius at or below zero becomes 0. Convert.ToInt32 rounds fractions to the nearest
            ' whole number with halves going to even, so 12.5 becomes 12 and 13.5 becomes 14.
            .ShoppingRadius = Convert.ToInt32(If(Me.VendorOperations.NormalShoppingRadius > 0, Me.VendorOperations.NormalShoppingRadius, 0D))

            ' A sales year is kept only alongside actual figures. With projected figures it is
            ' cleared.
            If IsActualVisible = True AndAlso Not String.IsNullOrEmpty(Me.VendorOperations.SalesYear) Then
                .SalesYear = Me.VendorOperations.SalesYear
            Else
                .SalesYear = Nothing
            End If
            ' All four sales values are cleared first so only one pair survives. Actual figures
            ' win when both are visible, and all four stay Nothing when neither is visible.
            .ActualSNAPSales = Nothing
            .ProjectedSNAPSales = Nothing
            .ActualTotalSales = Nothing
            .ProjectedTotalSales = Nothing

            If IsActualVisible Then
                .ActualSNAPSales = Me.VendorOperations.SNAPSalesActual
                .ActualTotalSales = Me.VendorOperations.FoodSalesActual
            ElseIf IsProjectedVisible Then
                .ProjectedSNAPSales = Me.VendorOperations.SNAPSalesProjected
                .ProjectedTotalSales = Me.VendorOperations.FoodSalesProjected
            End If

            ' Without a selection the supplier ID is not cleared and keeps its earlier value.
            If Not m_SelectedFormulaSupplier Is Nothing Then .FormulaSupplierID = m_SelectedFormulaSupplier.ID
            If Not m_SelectedGrocerySupplier Is Nothing Then .GrocerySupplierID = m_SelectedGrocerySupplier.ID

            ' The free-text secondary sources are copied as entered, independent of the supplier
            ' selections above.
            .SecondaryFormulaSupplier = Me.VendorOperations.OtherFormulaSource
            .SecondaryGrocerySupplier = Me.VendorOperations.OtherGrocerySource

            .HasScanningCapability = Me.VendorOperations.HasScanner
            .HasWICScanningCapability = Me.VendorOperations.EWICCapable
            .IsCompliantWithUnemployment = Me.VendorOperations.UnemploymentCompliant
            .WICSalesMoreThan50Percent = Me.VendorOperations.WICSalesMoreThan50Percent
            .IsAuthorizedByOtherStates = Me.VendorOperations.IsAuthorizedByOtherStates
            .Percent50InveInvoAvail = Me.VendorOperations.Percent50InveInvoAvail
        End With

        ' The list is rebuilt with exactly seven rows in order, DayOfWeek 0 for Sunday through 6
        ' for Saturday. Each row carries the ID from the screen's day object.
        m_VendorHoursOfOperations.Clear()

        Dim model As Model.HoursOfOperation = New Model.HoursOfOperation()
        model.ID = SundayHoursOfOperation.ID

        ' Every day row is tied to the operations record through VendorOperations.ID.
        model.VendorOperationID = Me.VendorOperations.ID
        model.DayOfWeek = CShort(0)
        model.Closed = SundayHoursOfOperation.Closed
        model.TwentyFourHour = SundayHoursOfOperation.TwentyFourHours

        ' The test is on StartTime, but the value stored is StartTimeHour.Value, so the hour must
        ' be present whenever a time is set. Only the hour is kept. When no time is set, the fresh
        ' row keeps its default.
        If Not IsNothing(SundayHoursOfOperation.StartTime) Then model.StartTime = CShort(SundayHoursOfOperation.StartTimeHour.Value)
        If Not IsNothing(SundayHoursOfOperation.EndTime) Then model.EndTime = CShort(SundayHoursOfOperation.EndTimeHour.Value)

        m_VendorHoursOfOperations.Add(model)

        model = New Model.HoursOfOperation()
        model.ID = MondayHoursOfOperation.ID
        model.VendorOperationID = Me.VendorOperations.ID
        model.DayOfWeek = CShort(1)
        model.Closed = MondayHoursOfOperation.Closed
        model.TwentyFourHour = MondayHoursOfOperation.TwentyFourHours

        ' Same pattern as Sunday: only the hour is stored, and a missing time leaves the default.
        If Not IsNothing(MondayHoursOfOperation.StartTime) Then model.StartTime = CShort(MondayHoursOfOperation.StartTimeHour.Value)
        If Not IsNothing(MondayHoursOfOperation.EndTime) Then model.EndTime = CShort(MondayHoursOfOperation.EndTimeHour.Value)

        m_VendorHoursOfOperations.Add(model)

        model = New Model.HoursOfOperation()
        model.ID = TuesdayHoursOfOperation.ID
        model.VendorOperationID = Me.VendorOperations.ID
        model.DayOfWeek = CShort(2)
        model.Closed = TuesdayHoursOfOperation.Closed
        model.TwentyFourHour = TuesdayHoursOfOperation.TwentyFourHours

        If Not IsNothing(TuesdayHoursOfOperation.StartTime) Then model.StartTime = CShort(TuesdayHoursOfOperation.StartTimeHour.Value)
        If Not IsNothing(TuesdayHoursOfOperation.EndTime) Then model.EndTime = CShort(TuesdayHoursOfOperation.EndTimeHour.Value)

        m_VendorHoursOfOperations.Add(model)

        model = New Model.HoursOfOperation()
        model.ID = WednesdayHoursOfOperation.ID
        model.VendorOperationID = Me.VendorOperations.ID
        model.DayOfWeek = CShort(3)
        model.Closed = WednesdayHoursOfOperation.Closed
        model.TwentyFourHour = WednesdayHoursOfOperation.TwentyFourHours

        If Not IsNothing(WednesdayHoursOfOperation.StartTime) Then model.StartTime = CShort(WednesdayHoursOfOperation.StartTimeHour.Value)
        If Not IsNothing(WednesdayHoursOfOperation.EndTime) Then model.EndTime = CShort(WednesdayHoursOfOperation.EndTimeHour.Value)

        m_VendorHoursOfOperations.Add(model)

        model = New Model.HoursOfOperation()
        model.ID = ThursdayHoursOfOperation.ID
        model.VendorOperationID = Me.VendorOperations.ID
        model.DayOfWeek = CShort(4)
        model.Closed = ThursdayHoursOfOperation.Closed
        model.TwentyFourHour = ThursdayHoursOfOperation.TwentyFourHours

        If Not IsNothing(ThursdayHoursOfOperation.StartTime) Then model.StartTime = CShort(ThursdayHoursOfOperation.StartTimeHour.Value)
        If Not IsNothing(ThursdayHoursOfOperation.EndTime) Then model.EndTime = CShort(ThursdayHoursOfOperation.EndTimeHour.Value)

        m_VendorHoursOfOperations.Add(model)

        model = New Model.HoursOfOperation()
        model.ID = FridayHoursOfOperation.ID
        model.VendorOperationID = Me.VendorOperations.ID
        model.DayOfWeek = CShort(5)
        model.Closed = FridayHoursOfOperation.Closed
        model.TwentyFourHour = FridayHoursOfOperation.TwentyFourHours

        If Not IsNothing(FridayHoursOfOperation.StartTime) Then model.StartTime = CShort(FridayHoursOfOperation.StartTimeHour.Value)
        If Not IsNothing(FridayHoursOfOperation.EndTime) Then model.EndTime = CShort(FridayHoursOfOperation.EndTimeHour.Value)

        m_VendorHoursOfOperations.Add(model)

        model = New Model.HoursOfOperation()
        model.ID = SaturdayHoursOfOperation.ID
        model.VendorOperationID = Me.VendorOperations.ID
        model.DayOfWeek = CShort(6)
        model.Closed = SaturdayHoursOfOperation.Closed
        model.TwentyFourHour = SaturdayHoursOfOperation.TwentyFourHours

        ' Saturday, the last of the seven rows, follows the same rule.
        If Not IsNothing(SaturdayHoursOfOperation.StartTime) Then model.StartTime = CShort(SaturdayHoursOfOperation.StartTimeHour.Value)
        If Not IsNothing(SaturdayHoursOfOperation.EndTime) Then model.EndTime = CShort(SaturdayHoursOfOperation.EndTimeHour.Value)

        m_VendorHoursOfOperations.Add(model)

        ' Copied unconditionally from the field on every call.
        m_VendorModel.DoNotContact = m_DoNotContact

    End Sub

#End Region

End Class
