' Collects a free-text care plan summary for either one individual or one family and saves it as a
' new care plan statement. Which constructor was used decides which of the two is kept, and
' OnSubmit uses that to pick the ID to fill. Edits to SummaryStatement set PageIsDirty. A submit
' or a clear resets the flag and raises SubmitButtonPressed so the host can react.
Imports System.Windows
Imports System.Printing
Imports System.IO.Packaging
Imports System.Windows.Xps.Packaging
Imports System.Security.Permissions
Imports Tormevo.Clinic.Model
Imports Tormevo.Model
Imports Tormevo.Framework


''' <summary>
''' The VM for the Care Plan Statements user control.
''' </summary>
Public Class CarePlanStatementControlVM
  Inherits ViewModelBase

#Region " Private Variables "
  Private m_CarePlanStatements As New CarePlanStatements
  Private m_SelectedApplicant As Individual = Nothing
  Private m_SelectedFamily As Model.Family = Nothing
  Private m_SummaryStatement As String

#End Region

#Region "Properties"

  Public Property CarePlanStatements() As CarePlanStatements
    Get
      Return m_CarePlanStatements
    End Get
    Set(ByVal Value As CarePlanStatements)
      m_CarePlanStatements = Value
    End Set
  End Property

  ''' <summary>
  ''' Non-empty input is trimmed before the comparison, so "  Ate well " is stored as "Ate well".
  ''' The page is marked dirty only if that differs from the stored text. Under VB string equality,
  ''' an empty string set over Nothing counts as no change.
  ''' </summary>
  Public Property SummaryStatement() As String
    Get
      Return m_SummaryStatement
    End Get
    Set(value As String)
      If Not String.IsNullOrEmpty(value) Then
        value = Trim(value)
      End If
      If Not m_SummaryStatement = value Then
        m_SummaryStatement = value
        ' Mark the page dirty
        Me.PageIsDirty = True
      End If
    End Set
  End Property

#End Region

#Region "Regular routines"

  Public Sub New(ByVal _Individual As Individual)
    m_SelectedApplicant = _Individual
  End Sub

  Public Sub New(ByVal _Family As Model.Family)
    m_SelectedFamily = _Family
  End Sub

#End Region

#Region "Command/Relay Commands"

  ''' <summary>
  ''' Each read builds a new RelayCommand, and both commands are disabled while the page is
  ''' read-only.
  ''' </summary>
  Public ReadOnly Property SubmitSummary() As System.Windows.Input.ICommand
    Get
      Return New RelayCommand(AddressOf OnSubmit, Function() Not PageIsReadOnly)
    End Get
  End Property

  Public ReadOnly Property ClearSummary() As System.Windows.Input.ICommand
    Get
      Return New RelayCommand(AddressOf OnClear, Function() Not PageIsReadOnly)
    End Get
  End Property

  ''' <summary>
  ''' Blank or whitespace-only text is ignored. A family ID takes precedence; otherwise the
  ''' individual's ID is used.
  ''' </summary>
  Private Sub OnSubmit(ByVal e As Object)
    If Not String.IsNullOrWhiteSpace(m_SummaryStatement) Then
      Dim newCarePlanStatement As New Tormevo.Model.CarePlanStatement
      If Not IsNothing(m_SelectedFamily) Then
        newCarePlanStatement.FamilyID = m_SelectedFamily.ID
      Else
        newCarePlanStatement.IndividualID = m_SelectedApplicant.ID
      End If
      newCarePlanStatement.SummaryStatement = m_SummaryStatement
      newCarePlanStatement.StatementDate = TormevoDate.Today
      newCarePlanStatement.EnteredBy = Tormevo.Model.AppUser.LoggedInUser.UserName
      newCarePlanStatement.SubmitSummaryStatement(newCarePlanStatement)


      PostStatusMessage(StringTable.CarePlan.InformationalMessages.NutritionAssessmentSaved)
      Me.PageIsDirty = False
      RaiseEvent SubmitButtonPressed()
    End If

  End Sub

  ''' <summary>
  ''' The summary text is left as it is; only the dirty flag is reset and the same event as submit
  ''' is raised.
  ''' </summary>
  Private Sub OnClear(ByVal e As Object)
    Me.PageIsDirty = False
    RaiseEvent SubmitButtonPressed()
  End Sub

#End Region

  Public Event SubmitButtonPressed()

End Class
