Namespace Tormevo.Model

    ''' <summary>
    ''' An expected date of delivery recorded for a pregnancy before the latest one.
    ''' </summary>
    Public Class EDDHistory
        Inherits ModelBase

        Public Property PregnancyID As Integer
        Public Property EDD As Date

        ''' <summary>The earlier expected dates of delivery of that pregnancy, oldest first.</summary>
        Public Shared Function GetEDDHistory(PregnancyID As Integer) As IList(Of EDDHistory)
            Return If(DataServicesFactory.GetCertificationDataService().GetEDDHistory(PregnancyID), New List(Of EDDHistory)).OrderBy(Function(h) h.CreatedDate).ThenBy(Function(h) h.ID).ToList()
        End Function

    End Class

End Namespace
