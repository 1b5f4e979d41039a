''' <summary>
''' Screen that shows the year-end closing of one fund.
''' </summary>
Public Class FundYearEndClosing
    Inherits ViewModelBase

    ''' <summary>Opens a new year-end closing record (the page opened by name, from the menu or from ManageFundYearEndClosing's close command).</summary>
    Public Sub New()
        Me.New(New Model.FundYearEndClose)
    End Sub

    ''' <summary>Opens the fund's year-end closing record.</summary>
    Public Sub New(ByVal FundYearEndClose As Model.FundYearEndClose)
        Me.FundYearEndClose = FundYearEndClose
    End Sub

    ''' <summary>The fund's year-end closing record.</summary>
    Public ReadOnly Property FundYearEndClose As Model.FundYearEndClose
End Class
