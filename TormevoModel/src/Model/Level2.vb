Namespace Tormevo.Model
    ''' <summary>
    ''' Level2 record, as the view models read it.
    ''' </summary>
    Public Class Level2
        Inherits Level

        ''' <summary>Every level 2 code, in display order.</summary>
        Public Shared Function GetAllLevel2() As List(Of Level2)
            Return DataServicesFactory.GetFinanceDataService().GetAllLevel2().OrderBy(Function(l) l.DisplayOrder).ToList()
        End Function

        ''' <summary>The level 2 codes still in use, in display order.</summary>
        Public Shared Function GetEnabledLevel2() As List(Of Level2)
            Return GetAllLevel2().Where(Function(l) l.IsEnabled).ToList()
        End Function

        ''' <summary>Stores a new code (ID 0) or the changes to an existing one; returns its ID.</summary>
        Public Shared Function AddorUpdateLevel2(Level As Level2) As Integer
            Level.ID = DataServicesFactory.GetFinanceDataService().SaveLevel2(Level)
            Return Level.ID
        End Function
    End Class
End Namespace
