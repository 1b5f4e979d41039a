''' <summary>
''' This contains the fields needed for each DataPoint field
''' </summary>
''' <remarks>NOTE: FormRendering attribute specifies the order and how to build XML</remarks>
Public Class FNS798DataForm

#Region "Constructors"
    Public Sub New()

    End Sub
#End Region

#Region "Fields"

    ''' <summary>
    ''' The first argument becomes the XML element name and the second is the sort key that
    ''' FNS798XmlGenerator orders by, so submissionId (10) is written first. The gaps of 10 let a
    ''' new property go between two existing ones without renumbering.
    ''' </summary>
    <Framework.FormRendering("submissionId", 10)>
    Public Property SubmissionId As String

    <Framework.FormRendering("submissionTimestamp", 20)>
    Public Property SubmissionTimestamp As String

    <Framework.FormRendering("form", 30)>
    Public Property Form As String

    <Framework.FormRendering("formVersion", 40)>
    Public Property FormVersion As String

    <Framework.FormRendering("program", 50)>
    Public Property Program As String

    <Framework.FormRendering("distributionAgency", 60)>
    Public Property DistributionAgency As String

    <Framework.FormRendering("onCYMonth", 70)>
    Public Property OnCalendarYearMonth As String

    <Framework.FormRendering("forCYMonth", 80)>
    Public Property ForCalendarYearMonth As String

    <Framework.FormRendering("submissionType", 90)>
    Public Property SubmissionType As String

    <Framework.FormRendering("revision", 100)>
    Public Property Revision As String

    <Framework.FormRendering("lastUpdateUser", 110)>
    Public Property LastUpdateUser As String

    <Framework.FormRendering("journalId", 120)>
    Public Property JournalId As String

    <Framework.FormRendering("status", 130)>
    Public Property Status As String

    ''' <summary>
    ''' This has the highest order, 140, so updatedSinceLastLoad is the last header element and is
    ''' written just before submissionData.
    ''' </summary>
    <Framework.FormRendering("updatedSinceLastLoad", 140)>
    Public Property UpdatedSinceLastLoad As String

    ''' <summary>
    ''' The list is created once and the property has no setter, so callers fill the returned list
    ''' in place. FNS798XmlGenerator writes the points in list order.
    ''' </summary>
    Dim m_dataPoints As List(Of Framework.DataPoint) = New List(Of Framework.DataPoint)()
    ''' <summary>
    ''' This is the list of all of the children data points
    ''' </summary>
    Public ReadOnly Property DataPoints As List(Of Framework.DataPoint)
        Get
            Return m_dataPoints
        End Get
    End Property

#End Region

End Class
