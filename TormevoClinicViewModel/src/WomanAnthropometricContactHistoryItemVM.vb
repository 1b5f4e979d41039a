''' <summary>
''' One past weight measurement of a woman, with the weight gain it shows against the expected gain.
''' </summary>
Public Class WomanAnthropometricContactHistoryItemVM
    Inherits ViewModelBase

    Private ReadOnly m_HistoryItem As Model.WomanAnthropometricContactHistoryItem

    Public Sub New(ByVal HistoryItem As Model.WomanAnthropometricContactHistoryItem)
        m_HistoryItem = HistoryItem
    End Sub

    ''' <summary>The measurement this row shows; its ID is the one deleted.</summary>
    Public ReadOnly Property HistoryModel As Model.WomanAnthropometricContact
        Get
            Return m_HistoryItem.Contact
        End Get
    End Property

    ''' <summary>Ticked in the grid to delete the row.</summary>
    Public Property DeleteHistory As Boolean

    Public ReadOnly Property MeasurementDate As Date?
        Get
            Return m_HistoryItem.Contact.MeasurementDate
        End Get
    End Property

    Public ReadOnly Property Height As String
        Get
            Dim h = m_HistoryItem.Contact.Height
            If h Is Nothing Then Return Nothing
            If IsMeasurementStandard Then Return String.Format("{0} ft, {1} in", h.Feet, h.Inches)
            Return String.Format("{0} cms", h.TotalCentimeters)
        End Get
    End Property

    Public ReadOnly Property Weight As String
        Get
            Return FormatWeight(m_HistoryItem.Contact.Weight, False)
        End Get
    End Property

    Public ReadOnly Property TotalWeightGain As String
        Get
            Return FormatWeight(m_HistoryItem.Contact.TotalWeightGain, m_HistoryItem.Contact.IsTotalWeightGainNegative)
        End Get
    End Property

    Public ReadOnly Property ExpectedWeightGain As String
        Get
            Return FormatWeight(m_HistoryItem.Contact.ExpectedWeightGain, False)
        End Get
    End Property

    ''' <summary>
    ''' The gain less the expected gain, in pounds (standard) or kilograms; blank without an expected gain.
    ''' </summary>
    Public ReadOnly Property DifferencweBetweenWeightGainAndExpected As String
        Get
            Dim c = m_HistoryItem.Contact
            If c.ExpectedWeightGain Is Nothing OrElse c.TotalWeightGain Is Nothing Then Return Nothing
            Dim gainGrams As Decimal = If(c.IsTotalWeightGainNegative, -1, 1) * c.TotalWeightGain.TotalWeightInGrams
            Dim diffGrams As Decimal = gainGrams - c.ExpectedWeightGain.TotalWeightInGrams
            If IsMeasurementStandard Then Return String.Format("{0:0.#} lb", diffGrams / 453.59237D)
            Return String.Format("{0:0.###} kg", diffGrams / 1000D)
        End Get
    End Property

    Private Function FormatWeight(ByVal Value As Model.Weight, ByVal IsNegative As Boolean) As String
        If Value Is Nothing Then Return Nothing
        Dim sign As String = If(IsNegative, "-", String.Empty)
        If IsMeasurementStandard Then Return String.Format("{0}{1} lb, {0}{2} oz", sign, Value.Pounds, Value.Ounces)
        Return String.Format("{0}{1} k, {0}{2} gm", sign, Value.Kilograms, Value.Grams)
    End Function
End Class
