Imports System.Runtime.CompilerServices

Namespace Tormevo.Model

    ''' <summary>The name a report is kept under, for the screens that find a report by its ReportName.</summary>
    Public Module ReportNameExtensions

        ''' <summary>The report's name (the member's string value).</summary>
        <Extension()>
        Public Function StringValue(Value As Reports.ReportName) As String
            Return Framework.ExtensionMethods.StringValue(Value)
        End Function

    End Module

End Namespace
