Namespace Tormevo.Model

    ''' <summary>
    ''' A record of a change sent to CNDS (the participant's ID changed), kept by the family service.
    ''' </summary>
    Public Class CndsTransactionHistory
        Inherits ModelBase

        ''' <summary>What the transaction was about, e.g. "PERS" for a person's record.</summary>
        Public Property TransactionType As String
        ''' <summary>The transaction's status; a new record starts "NEW".</summary>
        Public Property Status As String
        Public Property TransactionDate As Date
        Public Property AppUserID As Integer?
        Public Property IndividualID As Integer

        ' The individual's values before the change.
        Public Property CurrentParticipantID As String
        Public Property CurrentFirstName As String
        Public Property CurrentMiddleName As String
        Public Property CurrentLastName As String
        Public Property CurrentSuffix As String
        Public Property CurrentDateOfBirth As Date?

        ' The registry's values.
        Public Property CndsParticipantID As String
        Public Property CndsFirstName As String
        Public Property CndsMiddleInitial As String
        Public Property CndsLastName As String
        Public Property CndsSuffix As String
        Public Property CndsDateOfBirth As Date?

        ''' <summary>Sets the record's type, status "NEW", today's date and the signed-in user; returns the record.</summary>
        Public Shared Function SetCndsTransactionDefaultStatus(Record As CndsTransactionHistory, TransactionType As String) As CndsTransactionHistory
            Record.TransactionType = TransactionType
            Record.Status = "NEW"
            Record.TransactionDate = TormevoDate.Today
            Record.AppUserID = If(AppUser.LoggedInUser Is Nothing, CType(Nothing, Integer?), AppUser.LoggedInUser.ID)
            Return Record
        End Function

        ''' <summary>Copies the individual's current participant ID, name and date of birth into the record; returns the record.</summary>
        Public Shared Function PopulateCurrentDemographicValues(Record As CndsTransactionHistory, Individual As Individual) As CndsTransactionHistory
            Record.IndividualID = Individual.ID
            Record.CurrentParticipantID = Individual.ParticipantID
            Record.CurrentFirstName = Individual.FirstName
            Record.CurrentMiddleName = Individual.MiddleName
            Record.CurrentLastName = Individual.LastName
            Record.CurrentSuffix = Individual.Suffix
            Record.CurrentDateOfBirth = If(Individual.DateOfBirth = Date.MinValue, CType(Nothing, Date?), Individual.DateOfBirth)
            Return Record
        End Function

        ''' <summary>Copies the registry person's CNDS ID, name and date of birth into the record; returns the record.</summary>
        Public Shared Function PopulateCndsValues(Record As CndsTransactionHistory, Person As CndsPerson) As CndsTransactionHistory
            Record.CndsParticipantID = Person.ParticipantId
            Record.CndsFirstName = Person.FirstName
            Record.CndsMiddleInitial = Person.MiddleInitial
            Record.CndsLastName = Person.LastName
            Record.CndsSuffix = Person.NameSuffix
            Record.CndsDateOfBirth = Person.DateOfBirth
            Return Record
        End Function

    End Class

End Namespace
