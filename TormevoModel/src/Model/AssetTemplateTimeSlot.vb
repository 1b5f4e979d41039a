Namespace Tormevo.Model

    ''' <summary>
    ''' Asset template time slot record, as the view models read it.
    ''' </summary>
    Public Class AssetTemplateTimeSlot
        Inherits ModelBase

    End Class

End Namespace
