Namespace Tormevo.Model
    ''' <summary>
    ''' Level1 record, as the view models read it.
    ''' </summary>
    Public Class Level1
        Inherits Level

        ''' <summary>Every level 1 code, in display order.</summary>
        Public Shared Function GetAllLevel1() As List(Of Level1)
            Return DataServicesFactory.GetFinanceDataService().GetAllLevel1().OrderBy(Function(l) l.DisplayOrder).ToList()
        End Function

        ''' <summary>The level 1 codes still in use, in display order.</summary>
        Public Shared Function GetEnabledLevel1() As List(Of Level1)
            Return GetAllLevel1().Where(Function(l) l.IsEnabled).ToList()
        End Function

        ''' <summary>Stores a new code (ID 0) or the changes to an existing one; returns its ID.</summary>
        Public Shared Function AddorUpdateLevel1(Level As Level1) As Integer
            Level.ID = DataServicesFactory.GetFinanceDataService().SaveLevel1(Level)
            Return Level.ID
        End Function
    End Class
End Namespace
