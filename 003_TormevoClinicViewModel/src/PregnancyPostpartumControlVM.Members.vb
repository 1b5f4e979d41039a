Partial Public Class PregnancyPostpartumControlVM

    ''' <summary>
    ''' Number of infants or fetuses of this pregnancy; set from the infants' birth dates or the
    ''' number of pregnancy outcomes when the screen loads.
    ''' </summary>
    Public Property InfantFetusCount As Integer?
        Get
            Return m_InfantFetusCount
        End Get
        Set(value As Integer?)
            m_InfantFetusCount = value
            RaisePropertyChanged("InfantFetusCount")
        End Set
    End Property

    ''' <summary>
    ''' The woman's family, taken from the woman when the screen loads.
    ''' </summary>
    Public ReadOnly Property Family As Model.Family
        Get
            Return m_Family
        End Get
    End Property

End Class
