Namespace Tormevo.Model

    ''' <summary>
    ''' Adjunct program record, as the view models read it.
    ''' </summary>
    Public Class AdjunctProgram
        Inherits ModelBase

        Public Property IsMedicaid As Boolean
        Public Property lkReferralTypeID As Integer?
        Public Property ProgramName As String


        ''' <summary>The adjunct program (Medicaid, SNAP, TANF...) of that ID; Nothing when there is none.</summary>
        Public Shared Function GetByID(ID As Integer) As AdjunctProgram
            Return DataServicesFactory.GetCertificationDataService().GetAdjunctProgram(ID)
        End Function

    End Class

End Namespace
