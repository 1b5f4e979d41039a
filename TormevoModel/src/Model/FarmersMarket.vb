Imports System.Globalization

Namespace Tormevo.Model

    ''' <summary>
    ''' The import of the farmers and markets of the current farmers' market season from a text file.
    ''' </summary>
    Public NotInheritable Class FarmersMarket

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Imports the farmers and markets, one a line, fields separated by tabs or commas: farmer name,
        ''' farmer stamp, farmer status, farmer contract begin, farmer contract end, market name, market
        ''' stamp, market status (Active, Yes, Y, True or 1 for an active market), market contract begin
        ''' and market contract end. They go in the season whose dates hold today. Lines without ten
        ''' fields, a farmer and market name, or with dates that don't read (a heading line, say) are
        ''' skipped. Returns what was done, as shown to the user.
        ''' </summary>
        Public Shared Function ImportFarmersAndMarkets(Contents As String) As String
            Dim today = TormevoDate.Today
            Dim season = FarmersMarketSeason.GetAllFarmersMarketSeasons().Where(Function(s) s.SeasonStartDate.Date <= today AndAlso today <= s.SeasonEndDate.Date).OrderByDescending(Function(s) s.SeasonStartDate).FirstOrDefault()
            If season Is Nothing Then Return "No farmers' market season includes today; nothing was imported."
            Dim imported As New List(Of FarmersMarketVendor)
            Dim skipped As Integer = 0
            For Each line In If(Contents, String.Empty).Replace(vbCrLf, vbLf).Split(ChrW(10))
                If String.IsNullOrWhiteSpace(line) Then Continue For
                Dim vendor = ParseLine(line, season.ID)
                If vendor Is Nothing Then
                    skipped += 1
                Else
                    imported.Add(vendor)
                End If
            Next
            If imported.Count > 0 Then DataServicesFactory.GetFoodDataService().SaveFarmersMarketVendors(imported)
            Return String.Format("{0} farmer(s) and market(s) imported, {1} line(s) skipped.", imported.Count, skipped)
        End Function

        Private Shared Function ParseLine(Line As String, SeasonID As Integer) As FarmersMarketVendor
            Dim fields = Line.Split(If(Line.Contains(vbTab), ChrW(9), ","c)).Select(Function(f) f.Trim().Trim(""""c)).ToArray()
            If fields.Length < 10 OrElse fields(0).Length = 0 OrElse fields(5).Length = 0 Then Return Nothing
            Dim farmerBegin, farmerEnd, marketBegin, marketEnd As Date
            Dim culture = CultureInfo.CurrentCulture
            If Not Date.TryParse(fields(3), culture, DateTimeStyles.None, farmerBegin) OrElse Not Date.TryParse(fields(4), culture, DateTimeStyles.None, farmerEnd) OrElse
               Not Date.TryParse(fields(8), culture, DateTimeStyles.None, marketBegin) OrElse Not Date.TryParse(fields(9), culture, DateTimeStyles.None, marketEnd) Then Return Nothing
            Dim status = fields(7).ToUpperInvariant()
            Return New FarmersMarketVendor With {.FarmersMarketSeasonID = SeasonID,
                .FarmerName = fields(0), .FarmerStamp = fields(1), .FarmerStatus = fields(2), .FarmerContractBegin = farmerBegin, .FarmerContractEnd = farmerEnd,
                .MarketName = fields(5), .MarketStamp = fields(6), .MarketStatus = status = "ACTIVE" OrElse status = "YES" OrElse status = "Y" OrElse status = "TRUE" OrElse status = "1",
                .MarketContractBegin = marketBegin, .MarketContractEnd = marketEnd}
        End Function

    End Class

End Namespace
