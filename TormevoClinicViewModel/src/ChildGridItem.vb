''' <summary>
''' Holds one row of child measurements for a grid as plain properties over private fields. Apart
''' from ContactDate and AgeAtContact, every value is a String, so numbers arrive already formatted
''' and nothing here parses, rounds or range-checks them. Empty strings and Nothing are stored as
''' given. No change notification is raised, so a value set after the item is bound is not pushed to
''' the view.
''' </summary>
Public Class ChildGridItem
    ''' <summary>
    ''' Date is a value type, so an item whose date is never set holds the default Date rather than
    ''' Nothing.
    ''' </summary>
    Private m_ContactDate As Date
    ''' <summary>
    ''' Weight gains are stored as text, so any arithmetic on them must parse the string first.
    ''' </summary>
    Private m_TotalWeightGain As String
    Private m_ExpectedWeightGain As String
    ''' <summary>
    ''' Numeric age with no unit stated here; the readable form is kept separately in
    ''' m_AgeAtMeasurementDisplay, and nothing keeps the two consistent.
    ''' </summary>
    Private m_AgeAtContact As Long
    Private m_AgeAtMeasurementDisplay As String
    Private m_Height As String
    Private m_Weight As String
    Private m_BMI As String
    ''' <summary>
    ''' Percentiles are preformatted text; a value outside 0 to 100 or a non-numeric string is
    ''' accepted unchanged.
    ''' </summary>
    Private m_BMIToAgePercentile As String
    Private m_LengthToAgePercentile As String
    Private m_WeightToAgePercentile As String
    Private m_WeightToLengthPercentile As String
    Private m_HCToAgePercentile As String
    ''' <summary>
    ''' Free text; no fixed set of values is enforced.
    ''' </summary>
    Private m_MeasurementType As String

    Public Property ContactDate As Date
        Get
            Return m_ContactDate
        End Get
        Set(value As Date)
            m_ContactDate = value
        End Set
    End Property

    Public Property TotalWeightGain As String
        Get
            Return m_TotalWeightGain
        End Get
        Set(value As String)
            m_TotalWeightGain = value
        End Set
    End Property

    Public Property ExpectedWeightGain As String
        Get
            Return m_ExpectedWeightGain
        End Get
        Set(value As String)
            m_ExpectedWeightGain = value
        End Set
    End Property

    Public Property AgeAtContact As Long
        Get
            Return m_AgeAtContact
        End Get
        Set(value As Long)
            m_AgeAtContact = value
        End Set
    End Property

    Public Property AgeAtMeasurementDisplay As String
        Get
            Return m_AgeAtMeasurementDisplay
        End Get
        Set(value As String)
            m_AgeAtMeasurementDisplay = value
        End Set
    End Property

    Public Property Height As String
        Get
            Return m_Height
        End Get
        Set(value As String)
            m_Height = value
        End Set
    End Property

    Public Property Weight As String
        Get
            Return m_Weight
        End Get
        Set(value As String)
            m_Weight = value
        End Set
    End Property

    Public Property BMI As String
        Get
            Return m_BMI
        End Get
        Set(value As String)
            m_BMI = value
        End Set
    End Property

    Public Property BMIToAgePercentile As String
        Get
            Return m_BMIToAgePercentile
        End Get
        Set(value As String)
            m_BMIToAgePercentile = value
        End Set
    End Property

    Public Property LengthToAgePercentile As String
        Get
            Return m_LengthToAgePercentile
        End Get
        Set(value As String)
            m_LengthToAgePercentile = value
        End Set
    End Property
    Public Property WeightToAgePercentile As String
        Get
            Return m_WeightToAgePercentile
        End Get
        Set(value As String)
            m_WeightToAgePercentile = value
        End Set
    End Property
    Public Property WeightToLengthPercentile As String
        Get
            Return m_WeightToLengthPercentile
        End Get
        Set(value As String)
            m_WeightToLengthPercentile = value
        End Set
    End Property
    Public Property HCToAgePercentile As String
        Get
            Return m_HCToAgePercentile
        End Get
        Set(value As String)
            m_HCToAgePercentile = value
        End Set
    End Property
    Public Property MeasurementType As String
        Get
            Return m_MeasurementType
        End Get
        Set(value As String)
            m_MeasurementType = value
        End Set
    End Property

End Class
