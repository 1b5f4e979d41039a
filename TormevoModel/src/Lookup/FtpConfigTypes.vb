Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' The FTP/file-share configurations a batch process reads or writes its files through;
    ''' FtpConfig.FtpConfigTypeID holds one. Zero means none.
    ''' </summary>
    Public Enum FtpConfigTypes
        FileShareInput = 1
        FileShareOutput
        NovitasFTP
        NovitasSFTP
        EMRZeroAmountStatement
        EmittRoboson
        AMBCFirstDataOutput
        MDPDFPPOutput
        OptumEDIOutput
        MedImpactEDI
        Avelis
        LeaderDrugsOutput
        FormulaSupplierDelivery
    End Enum
End Namespace
