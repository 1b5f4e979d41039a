''' <summary>
''' Details of a vendor training event opened from the vendor training calendar.
''' </summary>
Public Class VendorTrainingEventDetails
    Inherits ViewModelBase

    ''' <summary>Shows that training event (a new one has ID -1).</summary>
    Public Sub New(ByVal Meeting As Meeting)
        Me.Meeting = Meeting
    End Sub

    ''' <summary>The training event shown.</summary>
    Public ReadOnly Property Meeting As Meeting
End Class
