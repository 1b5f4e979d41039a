Namespace Tormevo.Model

    ''' <summary>
    ''' IDs of the military statuses (Family.ctMilitaryStatusID) the screens name.
    ''' </summary>
    Public Enum MilitaryStatusEnum
        ''' <summary>The family is not a military family.</summary>
        NoMilitaryStatus = 1
    End Enum

End Namespace
