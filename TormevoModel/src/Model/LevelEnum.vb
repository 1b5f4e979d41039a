Namespace Tormevo.Model
    ''' <summary>
    ''' LevelEnum values the view models compare against.
    ''' </summary>
    Public Enum LevelEnum
        Level1
        Level2
        Level3
        Level4
    End Enum
End Namespace
