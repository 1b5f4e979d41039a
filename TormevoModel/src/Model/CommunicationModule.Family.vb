Imports System.Reflection
Imports System.Text.RegularExpressions

Namespace Tormevo.Model

    ''' <summary>
    ''' The family communication part of the communication queue's mail merge (the whole module is the
    ''' admin developer's CommunicationModule; this part holds only what the food screens print).
    ''' </summary>
    Partial Public Module CommunicationModule

        ''' <summary>
        ''' A family communication: the template's text (in the family's reading language, else its
        ''' first text) with each merge field, written as &lt;FieldName&gt;, replaced by the value of
        ''' the same-named property of the family, individual and appointment of the queue row (or
        ''' those given, when the caller has them loaded already), the queue row and the clinic.
        ''' </summary>
        Public Function FamilyCommunicationMailMerge(Queue As CommunicationQueue, Template As CommunicationTemplate, Optional Family As Family = Nothing, Optional Individual As Individual = Nothing, Optional Appointment As Appointment = Nothing) As String
            If Appointment Is Nothing AndAlso Queue.AppointmentID.HasValue AndAlso Queue.AppointmentID.Value > 0 Then Appointment = AppointmentModule.GetAppointmentByID(Queue.AppointmentID.Value)
            If Family Is Nothing AndAlso Queue.FamilyID.HasValue Then Family = Tormevo.Model.Family.GetFamily(Queue.FamilyID.Value)
            If Individual Is Nothing AndAlso Queue.IndividualID.HasValue Then Individual = Tormevo.Model.Family.GetIndividual(Queue.IndividualID.Value)
            Dim queueClinic As Tormevo.Model.Clinic = Nothing
            If Queue.ClinicID.HasValue Then
                queueClinic = Tormevo.Model.Clinic.GetClinic(Queue.ClinicID.Value)
            ElseIf Appointment IsNot Nothing AndAlso Appointment.ClinicID > 0 Then
                queueClinic = Tormevo.Model.Clinic.GetClinic(Appointment.ClinicID)
            End If
            If Template Is Nothing Then Return String.Empty
            Dim contents = CommunicationTemplate.GetCommunicationTemplateContentList(Template.ID)
            Dim languageID = If(Family?.LanguageRead Is Nothing, 0, Family.LanguageRead.ID)
            Dim content = If(contents.FirstOrDefault(Function(c) c.lkLanguageReadID = languageID), contents.FirstOrDefault())
            If content Is Nothing OrElse String.IsNullOrEmpty(content.Content) Then Return String.Empty
            Dim values = FamilyMergeFieldValues(New Object() {Family, Individual, Appointment, Queue, queueClinic})
            Dim merged = Regex.Replace(content.Content, "(<|&lt;)\s*([^<>&;/=""]+?)\s*(>|&gt;)",
                                      Function(m As Match) As String
                                          Dim value As String = Nothing
                                          If values.TryGetValue(FamilyMergeFieldKey(m.Groups(2).Value), value) Then Return System.Security.SecurityElement.Escape(value)
                                          Return m.Value
                                      End Function)
            If merged.TrimStart().StartsWith("<FlowDocument", StringComparison.Ordinal) Then Return merged
            Dim paragraphs = merged.Replace(vbCrLf, vbLf).Split(ChrW(10)).Select(Function(line) "<Paragraph>" & If(line.Contains("<"), System.Security.SecurityElement.Escape(line), line) & "</Paragraph>")
            Return "<FlowDocument xmlns=""http://schemas.microsoft.com/winfx/2006/xaml/presentation"">" & String.Concat(paragraphs) & "</FlowDocument>"
        End Function

        ''' <summary>A field's name as it is looked up: without spaces and underscores, in lower case.</summary>
        Private Function FamilyMergeFieldKey(Name As String) As String
            Return Name.Replace(" ", String.Empty).Replace("_", String.Empty).ToLowerInvariant()
        End Function

        ''' <summary>The values of the records' simple properties, under the property's name and under the type's name with it; the first record that has a name gives its value.</summary>
        Private Function FamilyMergeFieldValues(Records As IEnumerable(Of Object)) As Dictionary(Of String, String)
            Dim values As New Dictionary(Of String, String)
            For Each record In Records.Where(Function(r) r IsNot Nothing)
                For Each p In record.GetType().GetProperties(BindingFlags.Public Or BindingFlags.Instance).Where(Function(x) x.CanRead AndAlso x.GetIndexParameters().Length = 0)
                    Dim t = If(Nullable.GetUnderlyingType(p.PropertyType), p.PropertyType)
                    If Not (t.IsPrimitive OrElse t.IsEnum OrElse t Is GetType(String) OrElse t Is GetType(Decimal) OrElse t Is GetType(Date) OrElse t Is GetType(TimeSpan)) Then Continue For
                    Dim value = p.GetValue(record)
                    If value Is Nothing Then Continue For
                    Dim text = If(TypeOf value Is Date, If(CDate(value).TimeOfDay = TimeSpan.Zero, CDate(value).ToShortDateString(), CDate(value).ToString("g")), Convert.ToString(value))
                    Dim bare = FamilyMergeFieldKey(p.Name)
                    Dim typed = FamilyMergeFieldKey(record.GetType().Name & p.Name)
                    If Not values.ContainsKey(bare) Then values(bare) = text
                    If Not values.ContainsKey(typed) Then values(typed) = text
                Next
            Next
            Return values
        End Function

    End Module

End Namespace
