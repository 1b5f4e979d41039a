''' <summary>
''' Stand-in for the joins of the state database: which state agency a clinic, a family or an
''' individual belongs to (clinic, its local agency, that agency's state agency), found in the store.
''' </summary>
Friend Module StoreLinks

    ''' <summary>The state agency of the clinic's local agency; 0 when the clinic or agency is not kept.</summary>
    Friend Function StateAgencyIDOfClinic(ClinicID As Integer?) As Integer
        Dim clinic As Clinic = If(ClinicID.HasValue, Table(Of Clinic).Find(ClinicID.Value), Nothing)
        If clinic Is Nothing Then Return 0
        Dim agency As LocalAgency = Table(Of LocalAgency).Find(clinic.LocalAgencyID)
        Return If(agency Is Nothing, 0, agency.StateAgencyID)
    End Function

    ''' <summary>The local agency of the clinic; 0 when the clinic is not kept.</summary>
    Friend Function LocalAgencyIDOfClinic(ClinicID As Integer?) As Integer
        Dim clinic As Clinic = If(ClinicID.HasValue, Table(Of Clinic).Find(ClinicID.Value), Nothing)
        Return If(clinic Is Nothing, 0, clinic.LocalAgencyID)
    End Function

    Friend Function StateAgencyIDOfFamily(FamilyID As Integer?) As Integer
        Dim family As Family = If(FamilyID.HasValue, Table(Of Family).Find(FamilyID.Value), Nothing)
        Return If(family Is Nothing, 0, StateAgencyIDOfClinic(family.ClinicID))
    End Function

    Friend Function StateAgencyIDOfIndividual(IndividualID As Integer) As Integer
        Dim individual As Individual = Table(Of Individual).Find(IndividualID)
        Return If(individual Is Nothing, 0, StateAgencyIDOfFamily(individual.FamilyID))
    End Function

    ''' <summary>
    ''' The family (Nothing passes) with its clinic, the clinic with its local agency and that with its state agency,
    ''' as a read of the family joins them. The clinic, agency and state agency are copies of the stored rows, so
    ''' those rows (and every other answer of them) stay without the links. The family also carries its preferred
    ''' method of contact; one that has none (no page sets it) is given Print, so each family has one.
    ''' </summary>
    Friend Function LinkClinic(Family As Family) As Family
        If Family Is Nothing Then Return Nothing
        If Not Family.PreferredMethodOfContactID.HasValue Then Family.PreferredMethodOfContactID = PreferredMethodOfContact.Print
        Family.PreferredMethodOfContact = LookupTable(Of Lookup.PreferredMethodOfContact).Find(Family.PreferredMethodOfContactID.Value)
        Dim clinic = CopyOf(Table(Of Clinic).Find(Family.ClinicID))
        If clinic IsNot Nothing Then
            clinic.LocalAgency = CopyOf(Table(Of LocalAgency).Find(clinic.LocalAgencyID))
            If clinic.LocalAgency IsNot Nothing Then clinic.LocalAgency.StateAgency = CopyOf(Table(Of StateAgency).Find(clinic.LocalAgency.StateAgencyID))
        End If
        Family.Clinic = clinic
        Return Family
    End Function

    ''' <summary>
    ''' The family (Nothing passes) with its issuance frequency, as a read of the family joins it: the code-table row of its
    ''' IssuanceFrequencyID, else the system configuration's (whose IssuanceFrequency holds that row's ID).
    ''' </summary>
    Friend Function LinkIssuanceFrequency(Family As Family) As Family
        If Family Is Nothing Then Return Nothing
        Dim configured = Table(Of SystemConfiguration).All().FirstOrDefault()
        Family.IssuanceFrequency = LookupTable(Of Lookup.IssuanceFrequency).Find(If(Family.IssuanceFrequencyID, If(configured Is Nothing, 0, configured.IssuanceFrequency)))
        Return Family
    End Function

    ''' <summary>A copy of the stored clinic with a copy of its local agency, without the agency's clinics.</summary>
    Friend Function WithLocalAgency(Clinic As Clinic) As Clinic
        Dim copy = CopyOf(Clinic)
        copy.LocalAgency = CopyOf(Table(Of LocalAgency).Find(copy.LocalAgencyID))
        If copy.LocalAgency IsNot Nothing Then copy.LocalAgency.Clinics = Nothing
        Return copy
    End Function

    ''' <summary>A shallow copy of the stored row (its lists shared); Nothing for Nothing.</summary>
    Private Function CopyOf(Of T As ModelBase)(Row As T) As T
        If Row Is Nothing Then Return Nothing
        Return DirectCast(GetType(Object).GetMethod("MemberwiseClone", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Row, Nothing), T)
    End Function

    ''' <summary>
    ''' The individual's application (the last stored; Nothing when none is kept), linked both ways with the
    ''' stored individual, as the screens read an individual's Application and an application's Individual.
    ''' </summary>
    Friend Function LinkApplication(IndividualID As Integer) As Application
        Dim application = Table(Of Application).Where(Function(a) a.IndividualID = IndividualID).LastOrDefault()
        Dim individual As Individual = Table(Of Individual).Find(IndividualID)
        If individual Is Nothing Then Return application
        individual.Application = application
        If application IsNot Nothing Then application.Individual = individual
        Return application
    End Function

    ''' <summary>
    ''' The appointment (Nothing passes) with its person and its type as stored (those it was saved with when they
    ''' are not), as every read of an appointment joins them: the screens' appointment rows read both.
    ''' </summary>
    Friend Function LinkAppointment(Appointment As Appointment) As Appointment
        If Appointment Is Nothing Then Return Nothing
        Appointment.Individual = If(Table(Of Individual).Find(Appointment.IndividualID), Appointment.Individual)
        Appointment.AppointmentType = If(Table(Of AppointmentType).Find(Appointment.AppointmentTypeID), Appointment.AppointmentType)
        Return Appointment
    End Function

    ''' <summary>
    ''' The referral contact (Nothing passes) with its person as stored (the one it was saved with when that is not), as every
    ''' read of a referral contact joins it: printing its referral notice reads the person's family.
    ''' </summary>
    Friend Function LinkReferralContact(Contact As ReferralContact) As ReferralContact
        If Contact Is Nothing Then Return Nothing
        Contact.Individual = If(Table(Of Individual).Find(Contact.IndividualID), Contact.Individual)
        Return Contact
    End Function

    ''' <summary>The stored appointments that match, in ID order, each with its person and type.</summary>
    Friend Function LinkedAppointments(Predicate As Func(Of Appointment, Boolean)) As List(Of Appointment)
        Return Table(Of Appointment).Where(Predicate).Select(AddressOf LinkAppointment).ToList()
    End Function

    ''' <summary>The rows ordered by the sort fields (property names of the row type; unknown names are passed over).</summary>
    Friend Function SortedBy(Of T)(Rows As IEnumerable(Of T), SortFields As List(Of SortDescription)) As List(Of T)
        Dim sorted As IOrderedEnumerable(Of T) = Nothing
        For Each field In If(SortFields, New List(Of SortDescription))
            Dim prop = GetType(T).GetProperty(field.FieldName)
            If prop Is Nothing Then Continue For
            Dim key As Func(Of T, Object) = Function(r) prop.GetValue(r)
            Dim descending As Boolean = field.Direction = ComponentModel.ListSortDirection.Descending
            If sorted Is Nothing Then
                sorted = If(descending, Rows.OrderByDescending(key), Rows.OrderBy(key))
            Else
                sorted = If(descending, sorted.ThenByDescending(key), sorted.ThenBy(key))
            End If
        Next
        Return If(sorted, Rows).ToList()
    End Function

End Module
