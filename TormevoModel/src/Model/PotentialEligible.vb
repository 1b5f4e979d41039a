Namespace Tormevo.Model
    ''' <summary>
    ''' Potential Eligible record, as the view models read it.
    ''' </summary>
    Public Class PotentialEligible
        Inherits ModelBase

        Public Property PotentialEligibleTypeID As Integer
        Public Property Name As String
        Public Property TrackingDate As Date
        Public Property RepresentedYear As Integer
        Public Property Description As String
        Public Property PotentialEligibleDetail As List(Of PotentialEligibleDetail)
        Public Property UploadDate As Date
        Public Property PotentialEligibilityType As String

        ''' <summary>
        ''' Stores the data set with the detail rows it carries (none when PotentialEligibleDetail is
        ''' Nothing) and drops the stored detail rows of DeletedIDs; a new data set gets its ID.
        ''' </summary>
        Public Sub Save(DeletedIDs As List(Of Integer))
            ID = DataServicesFactory.GetCommonDataservice().SavePotentialEligible(Me, If(DeletedIDs, New List(Of Integer)))
        End Sub

        ''' <summary>The data sets of that type (0: any) whose tracking date falls within the dates given.</summary>
        Public Shared Function SearchPotentialEligibleData(PotentialEligibleTypeID As Integer, StartDate As Date?, EndDate As Date?) As List(Of PotentialEligible)
            Return DataServicesFactory.GetCommonDataservice().SearchPotentialEligibleData(PotentialEligibleTypeID, StartDate, EndDate)
        End Function

        ''' <summary>Deletes the data set with its detail rows; False when there was none.</summary>
        Public Shared Function DeletePotentialEligibleData(ID As Integer) As Boolean
            Return DataServicesFactory.GetCommonDataservice().DeletePotentialEligibleData(ID)
        End Function

        ''' <summary>
        ''' Uploads a CSV file of potential eligible counts: the first row names the columns after the
        ''' PotentialEligibleDetail fields (in any case and order), each further row is one detail row.
        ''' The data set (named after the file, tracked today) is saved and its rows stored under it.
        ''' False, with ErrorMessage telling why, when the file can't be read, names an unknown column or
        ''' holds a value that does not fit its column; nothing is stored then.
        ''' </summary>
        Public Function ProcessPotentialEligibleData(FilePath As String, ByRef ErrorMessage As String) As Boolean
            Dim lines As List(Of List(Of String))
            Try
                lines = Tormevo.Framework.File.ReadCSVFile(FilePath)
            Catch ex As Exception
                ErrorMessage = "The file could not be read: " & ex.Message & " "
                Return False
            End Try
            If lines Is Nothing OrElse lines.Count < 2 Then
                ErrorMessage = "The file holds no data rows. "
                Return False
            End If
            Dim columns As New List(Of Reflection.PropertyInfo)
            For Each columnName In lines(0)
                Dim column = GetType(PotentialEligibleDetail).GetProperty(columnName.Trim(), Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
                If column Is Nothing OrElse column.DeclaringType IsNot GetType(PotentialEligibleDetail) Then
                    ErrorMessage = "Unknown column " & columnName & ". "
                    Return False
                End If
                columns.Add(column)
            Next
            Dim details As New List(Of PotentialEligibleDetail)
            For i = 1 To lines.Count - 1
                If lines(i).All(Function(f) String.IsNullOrWhiteSpace(f)) Then Continue For
                Dim detail As New PotentialEligibleDetail
                For c = 0 To Math.Min(columns.Count, lines(i).Count) - 1
                    Dim text = lines(i)(c).Trim()
                    If text.Length = 0 Then Continue For
                    Dim target = If(Nullable.GetUnderlyingType(columns(c).PropertyType), columns(c).PropertyType)
                    Try
                        columns(c).SetValue(detail, Convert.ChangeType(text, target, Globalization.CultureInfo.InvariantCulture))
                    Catch ex As Exception
                        ErrorMessage = String.Format("Row {0}: {1} is no valid {2}. ", i + 1, text, columns(c).Name)
                        Return False
                    End Try
                Next
                details.Add(detail)
            Next
            Name = IO.Path.GetFileNameWithoutExtension(FilePath)
            TrackingDate = Date.Today
            RepresentedYear = Date.Today.Year
            UploadDate = Date.Now
            PotentialEligibleDetail = Nothing
            Save(Nothing)
            details.ForEach(Sub(d) d.PotentialEligibleID = ID)
            Model.PotentialEligibleDetail.SaveDetails(details)
            PotentialEligibleDetail = details
            Return True
        End Function
    End Class
End Namespace
