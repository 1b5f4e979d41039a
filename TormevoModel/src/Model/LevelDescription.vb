Namespace Tormevo.Model

    ''' <summary>
    ''' The headings of the four chart-of-accounts levels, kept apart for revenue and expense codes.
    ''' </summary>
    Public Class LevelDescription
        Inherits ModelBase

        Public Property IsExpense As Boolean
        Public Property Level1Description As String
        Public Property Level2Description As String
        Public Property Level3Description As String
        Public Property Level4Description As String

        ''' <summary>The expense (True) or revenue (False) headings; Nothing when none were set up.</summary>
        Public Shared Function GetFirstLevelDescription(IsExpense As Boolean) As LevelDescription
            Return DataServicesFactory.GetFinanceDataService().GetFirstLevelDescription(IsExpense)
        End Function

        ''' <summary>Stores new headings (ID 0) or the changes to existing ones; returns their ID.</summary>
        Public Shared Function AddorUpdateLevelDescription(Description As LevelDescription) As Integer
            Description.ID = DataServicesFactory.GetFinanceDataService().SaveLevelDescription(Description)
            Return Description.ID
        End Function

    End Class

End Namespace
