Namespace Tormevo.Model
    ''' <summary>
    ''' Level3 record, as the view models read it.
    ''' </summary>
    Public Class Level3
        Inherits Level

        ''' <summary>Every level 3 code, in display order.</summary>
        Public Shared Function GetAllLevel3() As List(Of Level3)
            Return DataServicesFactory.GetFinanceDataService().GetAllLevel3().OrderBy(Function(l) l.DisplayOrder).ToList()
        End Function

        ''' <summary>The level 3 codes still in use, in display order.</summary>
        Public Shared Function GetEnabledLevel3() As List(Of Level3)
            Return GetAllLevel3().Where(Function(l) l.IsEnabled).ToList()
        End Function

        ''' <summary>Stores a new code (ID 0) or the changes to an existing one; returns its ID.</summary>
        Public Shared Function AddorUpdateLevel3(Level As Level3) As Integer
            Level.ID = DataServicesFactory.GetFinanceDataService().SaveLevel3(Level)
            Return Level.ID
        End Function
    End Class
End Namespace
