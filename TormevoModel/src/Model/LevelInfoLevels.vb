Namespace Tormevo.Model
    ''' <summary>
    ''' The four chart-of-accounts levels, numbered as LevelInfo.GetLevelID reads them.
    ''' </summary>
    Public Enum LevelInfoLevels
        Level1 = 1
        Level2 = 2
        Level3 = 3
        Level4 = 4
    End Enum
End Namespace
