Namespace Tormevo.Model

    ''' <summary>
    ''' A language the staff of a master calendar slot speak.
    ''' </summary>
    Public Class MasterCalendarSlotLanguage
        Inherits ModelBase

        Public Property lkLanguageSpokenID As Integer
        Public Property MasterCalendarSlotID As Integer

    End Class

End Namespace
