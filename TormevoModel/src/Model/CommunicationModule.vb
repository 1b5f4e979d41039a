Imports System.Reflection
Imports System.Text.RegularExpressions

Namespace Tormevo.Model

    ''' <summary>
    ''' Mail merge of the communication queue: a template's text (a flow document, or plain text that
    ''' is made one) with each merge field, written as &lt;FieldName&gt;, replaced by the value of the
    ''' same-named property of the records the queued communication is about (the queue row, its
    ''' family, individual, appointment, clinic, local agency, vendor or organization). A field is
    ''' named either by the property alone (FirstName) or by the record's type and the property
    ''' (IndividualFirstName); spaces and case don't matter. Fields no record has stay as written.
    ''' </summary>
    Public Module CommunicationModule

        ''' <summary>An appointment communication: the family, individual and appointment of the queue row, and the appointment's clinic.</summary>
        Public Function ManageCommunicationQueueMailMerge(Queue As CommunicationQueue, Template As CommunicationTemplate) As String
            Dim appointment = QueuedAppointment(Queue)
            Dim family = QueuedFamily(Queue)
            Return Merge(Template, family, QueuedIndividual(Queue), appointment, Queue, QueuedClinic(Queue, appointment))
        End Function

        ''' <summary>
        ''' A family communication: the family, individual and appointment of the queue row (or those
        ''' given, when the caller has them loaded already) and the clinic.
        ''' </summary>
        Public Function FamilyCommunicationMailMerge(Queue As CommunicationQueue, Template As CommunicationTemplate, Optional Family As Family = Nothing, Optional Individual As Individual = Nothing, Optional Appointment As Appointment = Nothing) As String
            If Appointment Is Nothing Then Appointment = QueuedAppointment(Queue)
            If Family Is Nothing Then Family = QueuedFamily(Queue)
            If Individual Is Nothing Then Individual = QueuedIndividual(Queue)
            Return Merge(Template, Family, Individual, Appointment, Queue, QueuedClinic(Queue, Appointment))
        End Function

        ''' <summary>A finance communication: the queue row, its clinic and local agency.</summary>
        Public Function FinanceCommunicationMailMerge(Queue As CommunicationQueue, Template As CommunicationTemplate) As String
            Return Merge(Template, Queue, QueuedClinic(Queue, Nothing), QueuedLocalAgency(Queue))
        End Function

        ''' <summary>A food communication: the family and individual of the queue row, and its clinic.</summary>
        Public Function FoodCommunicationMailMerge(Queue As CommunicationQueue, Template As CommunicationTemplate) As String
            Return Merge(Template, QueuedFamily(Queue), QueuedIndividual(Queue), Queue, QueuedClinic(Queue, Nothing))
        End Function

        ''' <summary>An operations communication: the queue row, its clinic and local agency.</summary>
        Public Function OperationsCommunicationMailMerge(Queue As CommunicationQueue, Template As CommunicationTemplate) As String
            Return Merge(Template, Queue, QueuedClinic(Queue, Nothing), QueuedLocalAgency(Queue))
        End Function

        ''' <summary>A vendor communication: the vendor the queue row is about (its ParentID), the queue row and its clinic.</summary>
        Public Function VendorCommunicationMailMerge(Queue As CommunicationQueue, Template As CommunicationTemplate) As String
            Dim vendor As Vendor = If(Queue.ParentID.HasValue, Vendor.GetVendor(Queue.ParentID.Value), Nothing)
            Return Merge(Template, vendor, Queue, QueuedClinic(Queue, Nothing))
        End Function

        ''' <summary>An outreach communication: the organization referred to, the family and individual, and the clinic.</summary>
        Public Function OutreachCommunicationMailMerge(Queue As CommunicationQueue, Template As CommunicationTemplate) As String
            Dim organization As Organization = If(Queue.ReferredOrganizationID.HasValue, Organization.GetOrganization(Queue.ReferredOrganizationID.Value), Nothing)
            Return Merge(Template, organization, QueuedFamily(Queue), QueuedIndividual(Queue), Queue, QueuedClinic(Queue, Nothing))
        End Function

        Private Function QueuedFamily(Queue As CommunicationQueue) As Family
            Return If(Queue.FamilyID.HasValue, Family.GetFamily(Queue.FamilyID.Value), Nothing)
        End Function

        Private Function QueuedIndividual(Queue As CommunicationQueue) As Individual
            Return If(Queue.IndividualID.HasValue, Family.GetIndividual(Queue.IndividualID.Value), Nothing)
        End Function

        Private Function QueuedAppointment(Queue As CommunicationQueue) As Appointment
            Return If(Queue.AppointmentID.HasValue AndAlso Queue.AppointmentID.Value > 0, AppointmentModule.GetAppointmentByID(Queue.AppointmentID.Value), Nothing)
        End Function

        Private Function QueuedClinic(Queue As CommunicationQueue, Appointment As Appointment) As Clinic
            If Queue.ClinicID.HasValue Then Return Clinic.GetClinic(Queue.ClinicID.Value)
            If Appointment IsNot Nothing AndAlso Appointment.ClinicID > 0 Then Return Clinic.GetClinic(Appointment.ClinicID)
            Return Nothing
        End Function

        Private Function QueuedLocalAgency(Queue As CommunicationQueue) As LocalAgency
            If Not Queue.LocalAgencyID.HasValue Then Return Nothing
            Return LocalAgency.GetAllLocalAgencies().FirstOrDefault(Function(a) a.ID = Queue.LocalAgencyID.Value)
        End Function

        ''' <summary>
        ''' The template's text in the family's reading language (else its first text) with its
        ''' merge fields filled from the records; empty when the template has no text.
        ''' </summary>
        Private Function Merge(Template As CommunicationTemplate, ParamArray Records() As Object) As String
            If Template Is Nothing Then Return String.Empty
            Dim contents = CommunicationTemplate.GetCommunicationTemplateContentList(Template.ID)
            Dim family = Records.OfType(Of Family)().FirstOrDefault()
            Dim languageID = If(family?.LanguageRead Is Nothing, 0, family.LanguageRead.ID)
            Dim content = If(contents.FirstOrDefault(Function(c) c.lkLanguageReadID = languageID), contents.FirstOrDefault())
            If content Is Nothing OrElse String.IsNullOrEmpty(content.Content) Then Return String.Empty
            Dim values = FieldValues(Records)
            Dim merged = Regex.Replace(content.Content, "(<|&lt;)\s*([^<>&;/=""]+?)\s*(>|&gt;)",
                                      Function(m As Match) As String
                                          Dim value As String = Nothing
                                          If values.TryGetValue(FieldKey(m.Groups(2).Value), value) Then Return System.Security.SecurityElement.Escape(value)
                                          Return m.Value
                                      End Function)
            Return AsFlowDocument(merged)
        End Function

        ''' <summary>The text as flow document XAML: kept when it is one, else each line becomes a paragraph.</summary>
        Private Function AsFlowDocument(Text As String) As String
            If Text.TrimStart().StartsWith("<FlowDocument", StringComparison.Ordinal) Then Return Text
            Dim paragraphs = Text.Replace(vbCrLf, vbLf).Split(ChrW(10)).Select(Function(line) "<Paragraph>" & If(line.Contains("<"), System.Security.SecurityElement.Escape(line), line) & "</Paragraph>")
            Return "<FlowDocument xmlns=""http://schemas.microsoft.com/winfx/2006/xaml/presentation"">" & String.Concat(paragraphs) & "</FlowDocument>"
        End Function

        ''' <summary>A field's name as it is looked up: without spaces and underscores, in lower case.</summary>
        Private Function FieldKey(Name As String) As String
            Return Name.Replace(" ", String.Empty).Replace("_", String.Empty).ToLowerInvariant()
        End Function

        ''' <summary>The values of the records' simple properties, under the property's name and under the type's name with it; the first record that has a name gives its value.</summary>
        Private Function FieldValues(Records As IEnumerable(Of Object)) As Dictionary(Of String, String)
            Dim values As New Dictionary(Of String, String)
            For Each record In Records.Where(Function(r) r IsNot Nothing)
                For Each p In record.GetType().GetProperties(BindingFlags.Public Or BindingFlags.Instance).Where(Function(x) x.CanRead AndAlso x.GetIndexParameters().Length = 0 AndAlso IsSimple(x.PropertyType))
                    Dim value = p.GetValue(record)
                    If value Is Nothing Then Continue For
                    Dim text = If(TypeOf value Is Date, DateText(CDate(value)), Convert.ToString(value))
                    Dim bare = FieldKey(p.Name)
                    Dim typed = FieldKey(record.GetType().Name & p.Name)
                    If Not values.ContainsKey(bare) Then values(bare) = text
                    If Not values.ContainsKey(typed) Then values(typed) = text
                Next
            Next
            Return values
        End Function

        Private Function IsSimple(Type As Type) As Boolean
            Dim t = If(Nullable.GetUnderlyingType(Type), Type)
            Return t.IsPrimitive OrElse t.IsEnum OrElse t Is GetType(String) OrElse t Is GetType(Decimal) OrElse t Is GetType(Date) OrElse t Is GetType(TimeSpan)
        End Function

        Private Function DateText(Value As Date) As String
            Return If(Value.TimeOfDay = TimeSpan.Zero, Value.ToShortDateString(), Value.ToString("g"))
        End Function

    End Module

End Namespace
