' A view model for entering a nutrition care plan summary statement for either an individual or a
' family. The constructor used decides which ID the statement is filed under. Submit takes the
' text from the command parameter and builds a CarePlanStatement stamped with today's date and the
' logged-in user's name. It sends the statement, posts a status message and raises
' SubmitButtonPressed. Clear raises the same event without saving, and both commands are disabled
' on a read-only page.
Imports System.Windows.Input

Public Class CarePlanNCStatementControlVM
    Inherits ViewModelBase


#Region "Members"

    Private m_CarePlanStatements As New CarePlanStatements

    Private m_SelectedApplicant As Model.Individual = Nothing
    Private m_SelectedFamily As Model.Family = Nothing

#End Region

#Region "Commands"
    Public Event SubmitButtonPressed()
#End Region

#Region "Public Properties"
    Public Property CarePlanStatements() As CarePlanStatements
        Get
            Return m_CarePlanStatements
        End Get
        Set(ByVal value As CarePlanStatements)
            m_CarePlanStatements = value
        End Set
    End Property
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Each constructor sets only one of the two targets and leaves the other Nothing, which is how
    ''' OnSubmit decides where the statement belongs.
    ''' </summary>
    Public Sub New(ByVal _Individual As Model.Individual)
        m_SelectedApplicant = _Individual
    End Sub
    Public Sub New(ByVal _Family As Model.Family)
        m_SelectedFamily = _Family
    End Sub
#End Region

#Region "Commands"
    Public ReadOnly Property SubmitSummary() As ICommand
        Get
            Return New RelayCommand(AddressOf OnSubmit, AddressOf CanExecuteSubmit)
        End Get
    End Property

    Public ReadOnly Property ClearSummary() As ICommand
        Get
            Return New RelayCommand(AddressOf OnClear, AddressOf CanExecuteClear)
        End Get
    End Property


    Private Sub OnSubmit(ByVal e As Object)
        ' Text that is empty or only whitespace is dropped without a message or event; the
        ' parameter itself must not be Nothing because ToString is called on it.
        If Trim(e.ToString) = "" Then
            Exit Sub
        End If

        Dim _NutritionalStatementVM As New Model.CarePlanStatement
        ' A family takes precedence; when built for an individual, the family is Nothing and the
        ' individual's ID is used.
        If Not IsNothing(m_SelectedFamily) Then
            _NutritionalStatementVM.FamilyID = m_SelectedFamily.ID
        Else
            _NutritionalStatementVM.IndividualID = m_SelectedApplicant.ID
        End If
        ' The untrimmed text is stored, so leading and trailing spaces are kept.
        _NutritionalStatementVM.SummaryStatement = e.ToString
        _NutritionalStatementVM.StatementDate = Model.TormevoDate.Today
        _NutritionalStatementVM.EnteredBy = Model.AppUser.LoggedInUser.UserName

        _NutritionalStatementVM.SubmitSummaryStatement(_NutritionalStatementVM)

        PostStatusMessage(StringTable.CarePlan.InformationalMessages.NutritionAssessmentSaved)
        RaiseEvent SubmitButtonPressed()
    End Sub
    ''' <summary>
    ''' Raises the same event as a successful submit so the host closes or resets the same way, but
    ''' nothing is saved.
    ''' </summary>
    Private Sub OnClear(ByVal e As Object)

        RaiseEvent SubmitButtonPressed()
    End Sub
    Private Function CanExecuteSubmit(ByVal e As Object) As Boolean
        Return PageIsReadOnly = False
    End Function
    Private Function CanExecuteClear(ByVal e As Object) As Boolean
        Return PageIsReadOnly = False
    End Function
#End Region


End Class
