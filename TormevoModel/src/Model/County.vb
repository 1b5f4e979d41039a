Namespace Tormevo.Model

    ''' <summary>
    ''' County record, as the view models read it.
    ''' </summary>
    Public Class County
        Inherits ModelBase

        Public Property CountyName As String
        Public Property FIPSCode As String
        Public Property State As Lookup.State

        Public Shared ReadOnly Property AllCounties As List(Of County)
            Get
                Return DataServicesFactory.GetCommonDataservice().GetCounties()
            End Get
        End Property

        ' The counties of those states.
        Public Shared Function GetAllCounties(StateIDs As List(Of Integer)) As List(Of County)
            Return AllCounties.Where(Function(c) c.State IsNot Nothing AndAlso StateIDs.Contains(c.State.ID)).ToList()
        End Function

        ' County IDs by FIPS code, for the codes that name a county.
        Public Shared Function GetIDsByFipsCodes(FipsCodes As List(Of String)) As Dictionary(Of String, Integer)
            Return AllCounties.Where(Function(c) FipsCodes.Contains(c.FIPSCode)).GroupBy(Function(c) c.FIPSCode).ToDictionary(Function(g) g.Key, Function(g) g.First().ID)
        End Function

    End Class

End Namespace
