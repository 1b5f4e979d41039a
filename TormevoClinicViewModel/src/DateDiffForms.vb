''' <summary>
''' The DateDiff forms the view models call, handed on to Microsoft.VisualBasic's DateDiff. VB finds
''' this module before the imported one, so it holds every form called here: an interval and two
''' dates, the same with dates that may be empty (Date?, whose value must be set), and the
''' interval named by text ("d") with dates of any type.
''' </summary>
Public Module DateDiffForms

    Public Function DateDiff(Interval As DateInterval, Date1 As Date, Date2 As Date) As Long
        Return Microsoft.VisualBasic.DateAndTime.DateDiff(Interval, Date1, Date2)
    End Function

    Public Function DateDiff(Interval As DateInterval, Date1 As Date?, Date2 As Date?) As Long
        Return Microsoft.VisualBasic.DateAndTime.DateDiff(Interval, Date1.Value, Date2.Value)
    End Function

    Public Function DateDiff(Interval As String, Date1 As Object, Date2 As Object) As Long
        Return Microsoft.VisualBasic.DateAndTime.DateDiff(Interval, Date1, Date2)
    End Function

End Module
