Namespace Tormevo.Model
    ''' <summary>
    ''' Level4 record, as the view models read it.
    ''' </summary>
    Public Class Level4
        Inherits Level

        ''' <summary>Every level 4 code, in display order.</summary>
        Public Shared Function GetAllLevel4() As List(Of Level4)
            Return DataServicesFactory.GetFinanceDataService().GetAllLevel4().OrderBy(Function(l) l.DisplayOrder).ToList()
        End Function

        ''' <summary>The level 4 codes still in use, in display order.</summary>
        Public Shared Function GetEnabledLevel4() As List(Of Level4)
            Return GetAllLevel4().Where(Function(l) l.IsEnabled).ToList()
        End Function

        ''' <summary>Stores a new code (ID 0) or the changes to an existing one; returns its ID.</summary>
        Public Shared Function AddorUpdateLevel4(Level As Level4) As Integer
            Level.ID = DataServicesFactory.GetFinanceDataService().SaveLevel4(Level)
            Return Level.ID
        End Function
    End Class
End Namespace
