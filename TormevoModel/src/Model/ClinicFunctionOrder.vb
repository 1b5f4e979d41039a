Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic function order record, as the view models read it.
    ''' </summary>
    Public Class ClinicFunctionOrder
        Inherits ModelBase

        Public Property ClinicID As Integer
        Public Property DisplayOrder As Integer
        Public Property NavPage As NavPage
        Public Property NavPageID As Integer
        Public Property StateAgencyID As Integer

    End Class

End Namespace
