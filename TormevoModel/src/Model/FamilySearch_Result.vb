Namespace Tormevo.Model

    ''' <summary>
    ''' Family search result: result passed between the view models and the data services.
    ''' </summary>
    Public Class FamilySearch_Result

        Public Property CanNavigateToChildOrInfant As Boolean
        Public Property CanNavigateToFamilyFolder As Boolean
        Public Property CanNavigateToWoman As Boolean
        Public Property Family As Family
        Public Property FamilyID As Integer
        Public Property FirstName As String
        Public Property ID As Integer
        Public Property IsOnlineApplicant As Boolean
        Public Property LastName As String
        Public Property MiddleName As String
        ''' <summary>Who the result is: "I" a participant (individual), "P" a family's parent/guardian.</summary>
        Public Property Role As String
        ''' <summary>The WIC category code of an individual result ("I" infant, "C" child, ...); empty for a family result.</summary>
        Public Property WicCategory As String
        Public Property WicID As Integer

        ''' <summary>
        ''' The participants (and parents/guardians) that match every criterion given (empty
        ''' criteria are not applied), within the location: LocationID a LocationContext (state,
        ''' local agency or clinic) and LocationEntityID that agency's or clinic's ID.
        ''' </summary>
        Public Shared Function GetSearchResults(IsParentOrGuardian As Boolean, IsParticipant As Boolean, IsCaretaker As Boolean, IsProxy As Boolean, FirstName As String, IsFirstNameExact As Boolean, LastName As String, IsLastNameExact As Boolean, MiddleName As String, DateOfBirth As Date?, IsDateOfBirthExact As Boolean, ParticipantID As String, WicCategory As String, TelephoneNumber As String, AliasName As String, FamilyWicID As String, SSN As String, MedicaidNumber As String, LocationID As Short, LocationEntityID As Integer, IsOnlineApplicantSearch As Boolean, EBTCardNumber As String, ShowActive As Boolean) As IList(Of FamilySearch_Result)
            Return If(DataServicesFactory.GetFamilyDataservice().SearchFamilies(IsParentOrGuardian, IsParticipant, IsCaretaker, IsProxy, FirstName, IsFirstNameExact, LastName, IsLastNameExact, MiddleName, DateOfBirth, IsDateOfBirthExact, ParticipantID, WicCategory, TelephoneNumber, AliasName, FamilyWicID, SSN, MedicaidNumber, LocationID, LocationEntityID, IsOnlineApplicantSearch, EBTCardNumber, ShowActive), New List(Of FamilySearch_Result))
        End Function

    End Class

End Namespace
