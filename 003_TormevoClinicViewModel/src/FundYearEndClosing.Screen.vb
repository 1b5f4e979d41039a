''' <summary>
''' Screen that shows the year-end closing of one fund.
''' </summary>
Public Class FundYearEndClosing
    Inherits ViewModelBase

    ''' <summary>Opens the fund's year-end closing record.</summary>
    Public Sub New(ByVal FundYearEndClose As Model.FundYearEndClose)
        Me.FundYearEndClose = FundYearEndClose
    End Sub

    ''' <summary>The fund's year-end closing record.</summary>
    Public ReadOnly Property FundYearEndClose As Model.FundYearEndClose
End Class
