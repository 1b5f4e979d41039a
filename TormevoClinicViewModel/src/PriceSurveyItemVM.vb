''' <summary>
''' One UPC line of the price survey being edited. Its validation errors are kept as
''' (property name, message, show in summary) so the survey can copy them onto itself.
''' </summary>
Public Class PriceSurveyItemVM
    Implements INotifyPropertyChanged

    Private ReadOnly m_Upc As Model.PriceSurveyUpc

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub New(Upc As Model.PriceSurveyUpc)
        m_Upc = Upc
    End Sub

    Public ReadOnly Property PriceSurveyUpc As Model.PriceSurveyUpc
        Get
            Return m_Upc
        End Get
    End Property

    Public ReadOnly Property UpcCode As String
        Get
            Return m_Upc.UpcCode
        End Get
    End Property

    Public ReadOnly Property ValidationErrors As New List(Of Tuple(Of String, String, Boolean))
End Class
