' Holds the care plan statement being worked on and a list of earlier statements. Both start as
' new empty objects, so readers see Nothing only if a caller assigns it through the setters.
Imports System.Windows
Imports System.Printing
Imports Tormevo.Clinic.Model
Imports Tormevo.Model

''' <summary>
''' This is the viewModel for the care plan statements. Used by the care plan view.
''' </summary>
Public Class CarePlanStatements
  Inherits ViewModelBase

#Region " Private Variables "
  Private m_CarePlanStatement As New Tormevo.Model.CarePlanStatement
  Private m_PreviousCarePlanStatements As New List(Of Tormevo.Model.CarePlanStatement)
#End Region

#Region "Properties"

  Public Property CarePlanStatement() As Tormevo.Model.CarePlanStatement
    Get
      Return m_CarePlanStatement
    End Get
    Set(ByVal Value As Tormevo.Model.CarePlanStatement)
      m_CarePlanStatement = Value
    End Set
  End Property

  Public Property PreviousCarePlanStatements() As List(Of Tormevo.Model.CarePlanStatement)
    Get
      Return m_PreviousCarePlanStatements
    End Get
    Set(value As List(Of Tormevo.Model.CarePlanStatement))
      m_PreviousCarePlanStatements = value
    End Set
  End Property

#End Region

  ''' <summary>
  ''' Parameterless, so it can be created without arguments, as CarePlanStatementControlVM does for
  ''' its field.
  ''' </summary>
  Public Sub New()
  End Sub
End Class
