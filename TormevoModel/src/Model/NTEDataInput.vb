Namespace Tormevo.Model

    ''' <summary>
    ''' A data input an NTE (not-to-exceed) rule is computed from (NTERule.NTEDataInputID).
    ''' </summary>
    Public Class NTEDataInput
        Inherits ModelBase

        Public Property Name As String

        ''' <summary>Every NTE data input.</summary>
        Public Shared Function GetAllNTEDataInputs() As List(Of NTEDataInput)
            Return DataServicesFactory.GetVendorDataService().GetAllNTEDataInputs()
        End Function

    End Class

End Namespace
