Namespace Tormevo.Model

    ''' <summary>
    ''' Care plan statement record, as the view models read it.
    ''' </summary>
    Public Class CarePlanStatement
        Inherits ModelBase

        Public Property EnteredBy As String
        Public Property FamilyID As Integer
        Public Property IndividualID As Integer
        Public Property StatementDate As Date
        Public Property SummaryStatement As String

        ''' <summary>Stores the statement (a new one, or changes to one stored) and takes its ID.</summary>
        Public Sub SubmitSummaryStatement(Statement As CarePlanStatement)
            Statement.ID = DataServicesFactory.GetCarePlanDataService().SaveCarePlanStatement(Statement)
        End Sub

        ''' <summary>The statements stored for the family (or, with no family, the individual), oldest first.</summary>
        Public Shared Function GetCarePlanStatements(FamilyID As Integer, IndividualID As Integer) As List(Of CarePlanStatement)
            Return DataServicesFactory.GetCarePlanDataService().GetCarePlanStatements(FamilyID, IndividualID)
        End Function

    End Class

End Namespace
