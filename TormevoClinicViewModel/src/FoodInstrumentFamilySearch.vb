''' <summary>
''' A family search built with fixed True and False base flags plus the caller's agency-hiding
''' choice, adding a bindable ShowPopup flag.
''' </summary>
Public Class FoodInstrumentFamilySearch
    Inherits FamilySearch
    Sub New(HideUnassignedLocalAgencies As Boolean)
        MyBase.New(True, False, HideUnassignedLocalAgencies)
    End Sub
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            ' Raised after the field is stored, so bound views read the new value.
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    Private m_ShowPopup As Boolean
End Class
