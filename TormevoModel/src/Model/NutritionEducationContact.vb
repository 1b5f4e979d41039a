Namespace Tormevo.Model
    ''' <summary>
    ''' Nutrition Education Contact record, as the view models read it.
    ''' </summary>
    Public Class NutritionEducationContact
        Inherits ModelBase

        Public Property Individual As Individual
        ''' <summary>
        ''' Created empty with New, so a fresh contact never has Nothing here unless a caller sets
        ''' it.
        ''' </summary>
        Public Property NutritionEducationContactRefusals As New List(Of NutritionEducationContactRefusal)
        Public Property IndividualID As Integer
        Public Property ContactStaffAppUser As AppUser
        Public Property ContactDate As Date
        Public Property WasNutritionEducationOffered As Boolean
        Public Property IsHighRisk As Boolean
        ''' <summary>
        ''' Also starts as an empty list, so callers can add details without a null check.
        ''' </summary>
        Public Property NutritionEducationContactDetails As New List(Of NutritionEducationContactDetail)
        Public Shared Function GetNutritionEducationContact(NutritionEducationContactID As Integer) As NutritionEducationContact
            Return DataServicesFactory.GetAppointmentDataService().GetNutritionEducationContact(NutritionEducationContactID)
        End Function

        ''' <summary>
        ''' Takes a list of individual IDs and one contact date, plus the string R, which is passed
        ''' through unchanged.
        ''' </summary>
        Public Shared Function GetNutritionEducationContactByIndividualAndDate(IndividualListIds As List(Of Integer), ContactDate As Date, R As String) As List(Of NutritionEducationContact)
            Return DataServicesFactory.GetAppointmentDataService().GetNutritionEducationContactByIndividualAndDate(IndividualListIds, ContactDate, R)
        End Function
        ''' <summary>Stores the contacts given (each takes the ID it was stored under).</summary>
        Public Sub SaveNutrionEducationContact(Contacts As List(Of NutritionEducationContact))
            ' Stores all the contacts in one call. The returned IDs are matched to contacts by
            ' position.
            Dim ids As List(Of Integer) = DataServicesFactory.GetAppointmentDataService().SaveNutritionEducationContacts(Contacts)
            ' Math.Min bounds the loop to the shorter list. With 3 contacts and 2 IDs, contacts 0
            ' and 1 get new IDs and the third keeps its old one. With an empty list, 0 To -1 runs
            ' no passes. This instance is changed only if it is in the list.
            For i As Integer = 0 To Math.Min(ids.Count, Contacts.Count) - 1
                Contacts(i).ID = ids(i)
            Next
        End Sub

    End Class
End Namespace
