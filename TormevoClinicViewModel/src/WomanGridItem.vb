''' <summary>
''' Woman Grid Item
''' </summary>
Public Class WomanGridItem
    ''' <summary>
    ''' Display text for age, kept alongside the typed m_AgeAtContact; nothing keeps the two
    ''' consistent.
    ''' </summary>
    Private m_AgeAtMeasurementDisplay As String
    ''' <summary>
    ''' Not nullable, so an unset contact date reads as the default Date rather than Nothing.
    ''' </summary>
    Private m_ContactDate As Date
    ''' <summary>
    ''' Typed as Tormevo.Model.Age, while ChildGridItem holds AgeAtContact as a Long, so code
    ''' filling both grids must treat age differently.
    ''' </summary>
    Private m_AgeAtContact As Tormevo.Model.Age
    Private m_Height As String
    Private m_Weight As String
    ''' <summary>
    ''' A Double here but a String in ChildGridItem, so no rounding happens on storage: 60 / 1.62² ≈
    ''' 22.8624 is kept at full precision.
    ''' </summary>
    Private m_BMI As Double
    Private m_ExpectedWeightGain As String
    Private m_TotalWeightGain As String
    ''' <summary>
    ''' Both gestation values are Doubles, so fractions such as 38.5 are kept; nothing ties one to
    ''' the other.
    ''' </summary>
    Private m_WeeksGestation As Double
    Private m_GestationPeriod As Double
    ''' <summary>
    ''' Nullable, so a contact without an estimated delivery date holds Nothing; read HasValue
    ''' before Value.
    ''' </summary>
    Private m_EstimatedDeliveryDate As Date?

    Public Property AgeAtMeasurementDisplay As String
        Get
            Return m_AgeAtMeasurementDisplay
        End Get
        Set(value As String)
            m_AgeAtMeasurementDisplay = value
        End Set
    End Property

    Public Property ContactDate As Date
        Get
            Return m_ContactDate
        End Get
        Set(value As Date)
            m_ContactDate = value
        End Set
    End Property

    Public Property AgeAtContact As Tormevo.Model.Age
        Get
            Return m_AgeAtContact
        End Get
        Set(value As Tormevo.Model.Age)
            m_AgeAtContact = value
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

    Public Property BMI As Double
        Get
            Return m_BMI
        End Get
        Set(value As Double)
            m_BMI = value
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

    Public Property TotalWeightGain As String
        Get
            Return m_TotalWeightGain
        End Get
        Set(value As String)
            m_TotalWeightGain = value
        End Set
    End Property

    Public Property WeeksGestation As Double
        Get
            Return m_WeeksGestation
        End Get
        Set(value As Double)
            m_WeeksGestation = value
        End Set
    End Property

    Public Property GestationPeriod As Double
        Get
            Return m_GestationPeriod
        End Get
        Set(value As Double)
            m_GestationPeriod = value
        End Set
    End Property


    ''' <summary>
    ''' Comparing this with = while it holds Nothing yields Nothing, which an If treats as False.
    ''' </summary>
    Public Property EstimatedDeliveryDate As Date?
        Get
            Return m_EstimatedDeliveryDate
        End Get
        Set(value As Date?)
            m_EstimatedDeliveryDate = value
        End Set
    End Property

End Class
