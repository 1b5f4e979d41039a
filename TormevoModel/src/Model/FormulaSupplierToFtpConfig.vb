Namespace Tormevo.Model
    ''' <summary>
    ''' Links a formula supplier to the FTP settings its rebate files travel through
    ''' (FtpConfig.FormulaSupplierID).
    ''' </summary>
    Public NotInheritable Class FormulaSupplierToFtpConfig

        Private Sub New()
        End Sub

        ''' <summary>Saves the settings as the supplier's.</summary>
        Public Shared Sub InsertOrUpdateFormulaSupplierToFtpConfig(Config As FtpConfig, FormulaSupplierID As Integer)
            Config.FormulaSupplierID = FormulaSupplierID
            Config.Save()
        End Sub
    End Class
End Namespace
