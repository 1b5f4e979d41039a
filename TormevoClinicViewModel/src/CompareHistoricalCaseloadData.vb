''' <summary>
''' Popup that compares potential eligible data with the caseload of earlier years.
''' </summary>
Public Class CompareHistoricalCaseloadData
    Inherits ViewModelBase

    ''' <summary>
    ''' Compares the data set with the caseload of earlier years at its data level.
    ''' </summary>
    Public Sub New(PotentialEligible As Model.PotentialEligible, PotentialEligibilityType As String)
        Me.PotentialEligible = PotentialEligible
        Me.PotentialEligibilityType = PotentialEligibilityType
    End Sub

    ''' <summary>The potential eligible data set being compared.</summary>
    Public ReadOnly Property PotentialEligible As Model.PotentialEligible

    ''' <summary>The data level (state, agency, clinic, county, zip code...) of the data set.</summary>
    Public ReadOnly Property PotentialEligibilityType As String

    Private m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
End Class
