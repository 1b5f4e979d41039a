#Region "PclCompressionType Enumeration"
''' <summary>
''' The implicit values 0 to 8 follow the order of the numbered comments, so reordering members
''' changes the values.
''' </summary>
Public Enum PclCompressionType
    Uncompressed                  ' ESC №0
    RunLengthEncodes              ' ESC №1
    PackbitsBytewiseRunLength     ' ESC №2
    DeltaRowCompression           ' ESC №3
    BlockData                     ' ESC №4
    AdaptiveCompression           ' ESC №5
    CCITT31DCompression           ' ESC №6
    CCITT32DCompression           ' ESC №7
    CCITT4Compression             ' ESC №8
End Enum
#End Region
