' Editable object contract that raises ItemEndEdit and exposes a committed flag.
Imports System.ComponentModel

Public Interface IEditableNotificationObject
    Inherits IEditableObject

    Event ItemEndEdit(ByVal value As IEditableNotificationObject)

    Property ItemEditCommited As Boolean

End Interface
