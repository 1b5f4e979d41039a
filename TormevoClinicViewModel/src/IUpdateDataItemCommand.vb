''' <summary>
''' Contract for a command that updates one data item. It supplies combo-box choices, lists of
''' validation messages, errors and log entries, and the identifiers of the records it targets. It
''' also holds a string value and a date value, each with a PRE counterpart, plus Validate, Execute
''' and OnExecuteSuccess steps, with Execute returning success.
''' </summary>
Public Interface IUpdateDataItemCommand

    Function GetComboBox1Items() As List(Of UpdateDataItems.BindingClasses.GeneralListItem)

    Property ValidationMessages() As List(Of String)
    Property ValidationErrors() As List(Of String)
    Property ExecutionLogItems() As List(Of String)

    Property IndividualID() As Integer
    Property FamilyID() As Integer
    Property PregnancyID() As Integer
    Property ApplicationID() As Integer
    Property ParticipationID() As Integer
    Property CertificationID() As Integer

    Property String1Value() As String
    Property String1ValuePRE() As String

    Property Date1Value() As Nullable(Of Date)
    Property Date1ValuePRE() As Date

    Property ParticipantName() As String

    Property RefreshComboBox1OnParticipantIDChange() As Boolean

    Sub Validate()

    Function Execute() As Boolean

    Sub OnExecuteSuccess()

End Interface
