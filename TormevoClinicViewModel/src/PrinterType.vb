''' <summary>
''' Four printer models numbered 0 to 3, with Unknown placed last and not at zero.
''' </summary>
Public Enum PrinterType
    SourceTechnologiesST9530
    TroyHPLaserJetP3015
    RicohAficioMP5000
    Unknown
End Enum
