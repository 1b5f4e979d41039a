Namespace Tormevo.Model

    ''' <summary>
    ''' Fiscal year record, as the view models read it.
    ''' </summary>
    Public Class FiscalYear
        Inherits ModelBase

        Public Property Description As String
        Public Property EndDate As Date
        Public Property StartDate As Date
        Public Property YearTypeID As Integer

        ''' <summary>Every fiscal year of every type.</summary>
        Public Shared Function GetAllFiscalYears() As List(Of FiscalYear)
            Return DataServicesFactory.GetFinanceDataService().GetFiscalYears()
        End Function

        ''' <summary>
        ''' The fiscal years of that type; Federal counts as FFY, and State and FiscalYear (the year of the chart of
        ''' accounts that reserves and encumbrances book to) as SFY.
        ''' </summary>
        Public Shared Function GetFiscalYears(YearType As YearTypeEnum) As List(Of FiscalYear)
            Dim typeID As Integer = CInt(If(YearType = YearTypeEnum.Federal, YearTypeEnum.FFY, If(YearType = YearTypeEnum.State OrElse YearType = YearTypeEnum.FiscalYear, YearTypeEnum.SFY, YearType)))
            Return GetAllFiscalYears().Where(Function(y) y.YearTypeID = typeID).OrderBy(Function(y) y.StartDate).ToList()
        End Function

        Public Shared Function GetFederal() As List(Of FiscalYear)
            Return GetFiscalYears(YearTypeEnum.FFY)
        End Function

        Public Shared Function GetState() As List(Of FiscalYear)
            Return GetFiscalYears(YearTypeEnum.SFY)
        End Function

        Public Shared Function GetByID(ID As Integer) As FiscalYear
            Return GetAllFiscalYears().FirstOrDefault(Function(y) y.ID = ID)
        End Function

        ''' <summary>The fiscal year of that type the date falls in; Nothing when none.</summary>
        Public Shared Function GetByDate(Day As Date, YearType As YearTypeEnum) As FiscalYear
            Return GetFiscalYears(YearType).FirstOrDefault(Function(y) y.StartDate.Date <= Day.Date AndAlso Day.Date <= y.EndDate.Date)
        End Function

        Public Shared Function GetCurrent(YearType As YearTypeEnum) As FiscalYear
            Return GetByDate(Date.Today, YearType)
        End Function

        ''' <summary>The fiscal year of that type that ends in that calendar year.</summary>
        Public Shared Function GetFiscalYear(EndYear As Integer, YearType As YearTypeEnum) As FiscalYear
            Return GetFiscalYears(YearType).FirstOrDefault(Function(y) y.EndDate.Year = EndYear)
        End Function

        Public Shared Function GetPriorFiscalYear(EndYear As Integer, YearType As YearTypeEnum) As FiscalYear
            Return GetFiscalYear(EndYear - 1, YearType)
        End Function

        ''' <summary>The latest fiscal year of that type saved so far; Nothing when none.</summary>
        Public Shared Function GetFinalFiscalYearThatHasBeenSaved(YearType As YearTypeEnum) As FiscalYear
            Return GetFiscalYears(YearType).LastOrDefault()
        End Function

        ''' <summary>The fiscal year of that type in which the participation month starts.</summary>
        Public Shared Function GetFiscalYearByParticipationMonth(ParticipationMonthID As Integer, YearType As YearTypeEnum) As FiscalYear
            Dim month As ParticipationMonth = ParticipationMonth.GetParticipationMonth(ParticipationMonthID)
            Return If(month Is Nothing, Nothing, GetByDate(month.StartDate, YearType))
        End Function

        Public Shared Function SaveOrUpdateFiscalYear(FiscalYear As FiscalYear) As Integer
            FiscalYear.ID = DataServicesFactory.GetFinanceDataService().SaveFiscalYear(FiscalYear)
            Return FiscalYear.ID
        End Function


        ''' <summary>The agency fiscal years (the state-specific year type), in start order.</summary>
        Public Shared Function GetAgency() As List(Of FiscalYear)
            Return GetFiscalYears(YearTypeEnum.IndianaFY)
        End Function

        ''' <summary>The calendar years, in start order.</summary>
        Public Shared Function GetCalendar() As List(Of FiscalYear)
            Return GetFiscalYears(YearTypeEnum.CFY)
        End Function
    End Class

End Namespace
