Option Strict Off

''' <summary>
''' The private constructor and NotInheritable leave only the shared builders, so the class is never
''' instantiated. Each builder returns a fresh TableMap whose lambdas capture that map.
''' </summary>
Public NotInheritable Class FNS798MapBuilder
	''' <summary>
	''' A private constructor blocks `New FNS798MapBuilder()` from outside the class.
	''' </summary>
	Private Sub New()
	End Sub
	''' <summary>
	''' Table row 0 holds estimates and row 1 holds the second series, with months in columns 1 to
	''' 12. Column 0 is skipped by every Skip(1). Field number 13 on each line is the yearly total.
	''' </summary>
	Public Shared Function Build798FoodObligationEstimatesMap(ByVal tableId As Integer) As TableMap
		Dim theMap = New TableMap(tableId)
		' Fields 1.1 to 1.12 are filled from row 0 by the single-row helper. Field 1.13 is added
		' by its own rule, with id 10013, instead of by this call.
		theMap.AddMappingRulesForMultipleColumnsInASingleRow(Function(number) String.Format("798.201109.1.{0}", number), 1, 10000, 0, 1, 12)
		' This total reads row 0 directly instead of calling the month rules, so it stays correct
		' if those rules change format.
		theMap.AddMappingRule("798.201109.1.13", 10013, Function(table) (From item In table.Rows(0).ItemArray.Skip(1).Take(12) Select WrapDbNullValueWithDouble(item)).Sum().ToString())
		' Row 1 feeds fields 2.1 to 2.12 the same way row 0 feeds section 1. The 10100-based
		' numbers keep them apart from the 10000-based section 1 ids.
		theMap.AddMappingRulesForMultipleColumnsInASingleRow(Function(number) String.Format("798.201109.2.{0}", number), 1, 10100, 1, 1, 12)
		' The total of row 1 is summed straight from the cells, so a DBNull month counts as 0. For
		' example, twelve months of 10 give "120".
		theMap.AddMappingRule("798.201109.2.13", 10113, Function(table) (From item In table.Rows(1).ItemArray.Skip(1).Take(12) Select WrapDbNullValueWithDouble(item)).Sum().ToString())
		' Each month of field 3 is row 0 minus row 1 in the same column. For example, 500 in row 0
		' and 420 in row 1 for month 3 give field 3.3 = "80". A negative result is kept as it is.
		theMap.AddMappingRulesForCalculatedRow(Function(number) String.Format("798.201109.3.{0}", number), 1, 10200, 1, 12, Function(table, column) (WrapDbNullValueWithDouble(table.Rows(0).ItemArray(column)) - WrapDbNullValueWithDouble(table.Rows(1).ItemArray(column))).ToString())
		' Summing each row first and then subtracting gives the same number as adding the twelve
		' 3.x months. For example, 6000 − 5000 = 1000 either way. It reads the table twice but
		' never calls the 3.x rules.
		theMap.AddMappingRule("798.201109.3.13", 10213, Function(table) ((From item In table.Rows(0).ItemArray.Skip(1).Take(12) Select WrapDbNullValueWithDouble(item)).Sum() - (From item In table.Rows(1).ItemArray.Skip(1).Take(12) Select WrapDbNullValueWithDouble(item)).Sum()).ToString())
		Return theMap
	End Function
	''' <summary>
	''' Rows 0 and 1 feed fields 4 and 5, rows 3 to 7 feed fields 7 to 11, and row 9 feeds field 13.
	''' Rows 2 and 8 are never read here. Fields 12 and 14 are derived from those rows. The later
	''' 12.13, 14.13 and alias rules depend on the 12.x keys, so the order of the calls below
	''' matters.
	''' </summary>
	Public Shared Function BuildActualFoodOutlaysMap(ByVal tableId As Integer) As TableMap
		' A new map is made on every call. The lambdas below capture this one instance, so rules
		' from two calls never read each other's keys.
		Dim theMap = New TableMap(tableId)
		' Row 0, months 1 to 12, becomes fields 4.1 to 4.12. Section 4 has ids starting at 10300.
		theMap.AddMappingRulesForMultipleColumnsInASingleRow(Function(number) String.Format("798.201109.4.{0}", number), 1, 10300, 0, 1, 12)
		theMap.AddMappingRule("798.201109.4.13", 10313, Function(table) (From item In table.Rows(0).ItemArray.Skip(1).Take(12) Select WrapDbNullValueWithDouble(item)).Sum().ToString())
		' This rule passes the raw cell text through without a null check. A DBNull cell yields an
		' empty string here rather than "0".
		theMap.AddMappingRule("798.201109.5.12", 10412, Function(table) table.Rows(1).ItemArray(12).ToString())
		' Skip(12).Take(1) takes only the month 12 column, so this total always equals 5.12 as a
		' number.
		theMap.AddMappingRule("798.201109.5.13", 10413, Function(table) (From item In table.Rows(1).ItemArray.Skip(12).Take(1) Select WrapDbNullValueWithDouble(item)).Sum().ToString)
		' Field 6 adds rows 0 and 1 for every month. Row 1 is used in all twelve columns here,
		' although only its month 12 cell is published, as field 5.12. For example, 800 + 0 for
		' month 1 gives "800".
		theMap.AddMappingRulesForCalculatedRow(Function(number) String.Format("798.201109.6.{0}", number), 1, 10500, 1, 12, Function(table, column) (WrapDbNullValueWithDouble(table.Rows(0).ItemArray(column)) + WrapDbNullValueWithDouble(table.Rows(1).ItemArray(column))).ToString())
		theMap.AddMappingRule("798.201109.6.13", 10513, Function(table) ((From item In table.Rows(0).ItemArray.Skip(1).Take(12) Select WrapDbNullValueWithDouble(item)).Sum() + (From item In table.Rows(1).ItemArray.Skip(1).Take(12) Select WrapDbNullValueWithDouble(item)).Sum()).ToString())
		' Rows 3 to 7 feed fields 7 to 11 in order, each with its own hundred-block of ids from
		' 10600 to 11000. Each block gets a 13 total summed straight from its row.
		theMap.AddMappingRulesForMultipleColumnsInASingleRow(Function(number) String.Format("798.201109.7.{0}", number), 1, 10600, 3, 1, 12)
		theMap.AddMappingRule("798.201109.7.13", 10613, Function(table) (From item In table.Rows(3).ItemArray.Skip(1).Take(12) Select WrapDbNullValueWithDouble(item)).Sum().ToString)
		theMap.AddMappingRulesForMultipleColumnsInASingleRow(Function(number) String.Format("798.201109.8.{0}", number), 1, 10700, 4, 1, 12)
		theMap.AddMappingRule("798.201109.8.13", 10713, Function(table) (From item In table.Rows(4).ItemArray.Skip(1).Take(12) Select WrapDbNullValueWithDouble(item)).Sum().ToString)

		' Row 2 is skipped between field 8 (row 4) and field 9 (row 5). Nothing in this builder
		' reads row 2.
		theMap.AddMappingRulesForMultipleColumnsInASingleRow(Function(number) String.Format("798.201109.9.{0}", number), 1, 10800, 5, 1, 12)
		theMap.AddMappingRule("798.201109.9.13", 10813, Function(table) (From item In table.Rows(5).ItemArray.Skip(1).Take(12) Select WrapDbNullValueWithDouble(item)).Sum().ToString)
		theMap.AddMappingRulesForMultipleColumnsInASingleRow(Function(number) String.Format("798.201109.10.{0}", number), 1, 10900, 6, 1, 12)
		theMap.AddMappingRule("798.201109.10.13", 10913, Function(table) (From item In table.Rows(6).ItemArray.Skip(1).Take(12) Select WrapDbNullValueWithDouble(item)).Sum().ToString)
		theMap.AddMappingRulesForMultipleColumnsInASingleRow(Function(number) String.Format("798.201109.11.{0}", number), 1, 11000, 7, 1, 12)
		theMap.AddMappingRule("798.201109.11.13", 11013, Function(table) (From item In table.Rows(7).ItemArray.Skip(1).Take(12) Select WrapDbNullValueWithDouble(item)).Sum().ToString)
		' Field 12 per month is row 0 plus row 1 minus rows 3 to 7. For example, 1000 + 200 − (100
		' + 50 + 25 + 25 + 0) gives "1000". Each DBNull cell counts as 0, so a missing deduction
		' raises the result rather than failing.
		theMap.AddMappingRulesForCalculatedRow(Function(number) String.Format("798.201109.12.{0}", number), 1, 11100, 1, 12, Function(table, column) (WrapDbNullValueWithDouble(table.Rows(0).ItemArray(column)) + WrapDbNullValueWithDouble(table.Rows(1).ItemArray(column)) - WrapDbNullValueWithDouble(table.Rows(3).ItemArray(column)) - WrapDbNullValueWithDouble(table.Rows(4).ItemArray(column)) - WrapDbNullValueWithDouble(table.Rows(5).ItemArray(column)) - WrapDbNullValueWithDouble(table.Rows(6).ItemArray(column)) - WrapDbNullValueWithDouble(table.Rows(7).ItemArray(column))).ToString())
		theMap.AddMappingRule("798.201109.12.13", 11150, Function(table) (Convert.ToDouble(theMap("798.201109.12.1").Rule(table)) + Convert.ToDouble(theMap("798.201109.12.2").Rule(table)) + Convert.ToDouble(theMap("798.201109.12.3").Rule(table)) + Convert.ToDouble(theMap("798.201109.12.4").Rule(table)) + Convert.ToDouble(theMap("798.201109.12.5").Rule(table)) + Convert.ToDouble(theMap("798.201109.12.6").Rule(table)) + Convert.ToDouble(theMap("798.201109.12.7").Rule(table)) + Convert.ToDouble(theMap("798.201109.12.8").Rule(table)) + Convert.ToDouble(theMap("798.201109.12.9").Rule(table)) + Convert.ToDouble(theMap("798.201109.12.10").Rule(table)) + Convert.ToDouble(theMap("798.201109.12.11").Rule(table)) + Convert.ToDouble(theMap("798.201109.12.12").Rule(table))).ToString())
		' Row 9 feeds fields 13.1 to 13.12. Row 8 is the one left out between fields 11 and 13.
		theMap.AddMappingRulesForMultipleColumnsInASingleRow(Function(number) String.Format("798.201109.13.{0}", number), 1, 11200, 9, 1, 12)
		theMap.AddMappingRule("798.201109.13.13", 11213, Function(table) String.Empty)
		' This passes the 12.1 delegate itself, fetched while the map is being built, so field
		' 14.1 always returns exactly what field 12.1 returns. The 12.x rules must already be in
		' the map at this point. Moving these lines above the field 12 call would break the
		' lookup.
		theMap.AddMappingRule("798.201109.14.1", 11301, theMap("798.201109.12.1").Rule)
		theMap.AddMappingRule("798.201109.14.2", 11302, theMap("798.201109.12.2").Rule)
		theMap.AddMappingRule("798.201109.14.3", 11303, theMap("798.201109.12.3").Rule)
		theMap.AddMappingRule("798.201109.14.4", 11304, theMap("798.201109.12.4").Rule)
		theMap.AddMappingRule("798.201109.14.5", 11305, theMap("798.201109.12.5").Rule)
		theMap.AddMappingRule("798.201109.14.6", 11306, theMap("798.201109.12.6").Rule)
		theMap.AddMappingRule("798.201109.14.7", 11307, theMap("798.201109.12.7").Rule)
		theMap.AddMappingRule("798.201109.14.8", 11308, theMap("798.201109.12.8").Rule)
		theMap.AddMappingRule("798.201109.14.9", 11309, theMap("798.201109.12.9").Rule)
		theMap.AddMappingRule("798.201109.14.10", 11310, theMap("798.201109.12.10").Rule)
		theMap.AddMappingRule("798.201109.14.11", 11311, theMap("798.201109.12.11").Rule)
		theMap.AddMappingRule("798.201109.14.12", 11312, theMap("798.201109.12.12").Rule)
		' Fields 14.1 to 14.12 share the 12.x delegates, so this total always equals 12.13 as a
		' number. It is stored under its own id, 11313.
		theMap.AddMappingRule("798.201109.14.13", 11313, Function(table) (Convert.ToDouble(theMap("798.201109.14.1").Rule(table)) + Convert.ToDouble(theMap("798.201109.14.2").Rule(table)) + Convert.ToDouble(theMap("798.201109.14.3").Rule(table)) + Convert.ToDouble(theMap("798.201109.14.4").Rule(table)) + Convert.ToDouble(theMap("798.201109.14.5").Rule(table)) + Convert.ToDouble(theMap("798.201109.14.6").Rule(table)) + Convert.ToDouble(theMap("798.201109.14.7").Rule(table)) + Convert.ToDouble(theMap("798.201109.14.8").Rule(table)) + Convert.ToDouble(theMap("798.201109.14.9").Rule(table)) + Convert.ToDouble(theMap("798.201109.14.10").Rule(table)) + Convert.ToDouble(theMap("798.201109.14.11").Rule(table)) + Convert.ToDouble(theMap("798.201109.14.12").Rule(table))).ToString())
		Return theMap
	End Function
	''' <summary>
	''' Rows 0 to 3 feed parts 15A to 15D, and 15E is their sum. Rows 5 to 7 feed 16A to 16C, and
	''' 16D is their sum. Row 9 feeds field 17. Rows 4 and 8 are never read. Field 18 combines all
	''' of these for the reported months and switches to row 10 for the months after them, so
	''' numberOfReportedMonths decides which source each month of field 18 uses.
	''' </summary>
	Public Shared Function BuildFederalParticipationMap(ByVal tableId As Integer, ByVal numberOfReportedMonths As Integer) As TableMap
		Dim theMap = New TableMap(tableId)
		' Rows 0, 1, 2 and 3 map to 15A, 15B, 15C and 15D in that order. Each gets a hundred-block
		' of ids from 11400 to 11700.
		theMap.AddMappingRulesForMultipleColumnsInASingleRow(Function(number) String.Format("798.201109.15A.{0}", number), 1, 11400, 0, 1, 12)
		theMap.AddMappingRule("798.201109.15A.13", 11413, Function(table) (From item In table.Rows(0).ItemArray.Skip(1).Take(12) Select WrapDbNullValueWithDouble(item)).Sum().ToString)
		theMap.AddMappingRulesForMultipleColumnsInASingleRow(Function(number) String.Format("798.201109.15B.{0}", number), 1, 11500, 1, 1, 12)
		theMap.AddMappingRule("798.201109.15B.13", 11513, Function(table) (From item In table.Rows(1).ItemArray.Skip(1).Take(12) Select WrapDbNullValueWithDouble(item)).Sum().ToString)
		theMap.AddMappingRulesForMultipleColumnsInASingleRow(Function(number) String.Format("798.201109.15C.{0}", number), 1, 11600, 2, 1, 12)
		theMap.AddMappingRule("798.201109.15C.13", 11613, Function(table) (From item In table.Rows(2).ItemArray.Skip(1).Take(12) Select WrapDbNullValueWithDouble(item)).Sum().ToString)
		theMap.AddMappingRulesForMultipleColumnsInASingleRow(Function(number) String.Format("798.201109.15D.{0}", number), 1, 11700, 3, 1, 12)
		theMap.AddMappingRule("798.201109.15D.13", 11713, Function(table) (From item In table.Rows(3).ItemArray.Skip(1).Take(12) Select WrapDbNullValueWithDouble(item)).Sum().ToString)

		' 15E adds the four 15 rows for each month. For example, 100 + 50 + 30 + 20 for month 4
		' gives "200". A DBNull cell counts as 0.
		theMap.AddMappingRulesForCalculatedRow(Function(number) String.Format("798.201109.15E.{0}", number), 1, 11800, 1, 12, Function(table, column) (WrapDbNullValueWithDouble(table.Rows(0).ItemArray(column)) + WrapDbNullValueWithDouble(table.Rows(1).ItemArray(column)) + WrapDbNullValueWithDouble(table.Rows(2).ItemArray(column)) + WrapDbNullValueWithDouble(table.Rows(3).ItemArray(column))).ToString)
		' 15E.13 adds the twelve 15E month rules, looked up by key at call time. It equals 15A.13
		' + 15B.13 + 15C.13 + 15D.13 as a number, but it reaches that by a different path.
		theMap.AddMappingRule("798.201109.15E.13", 11813, Function(table) (Convert.ToDouble(theMap("798.201109.15E.1").Rule(table)) + Convert.ToDouble(theMap("798.201109.15E.2").Rule(table)) + Convert.ToDouble(theMap("798.201109.15E.3").Rule(table)) + Convert.ToDouble(theMap("798.201109.15E.4").Rule(table)) + Convert.ToDouble(theMap("798.201109.15E.5").Rule(table)) + Convert.ToDouble(theMap("798.201109.15E.6").Rule(table)) + Convert.ToDouble(theMap("798.201109.15E.7").Rule(table)) + Convert.ToDouble(theMap("798.201109.15E.8").Rule(table)) + Convert.ToDouble(theMap("798.201109.15E.9").Rule(table)) + Convert.ToDouble(theMap("798.201109.15E.10").Rule(table)) + Convert.ToDouble(theMap("798.201109.15E.11").Rule(table)) + Convert.ToDouble(theMap("798.201109.15E.12").Rule(table))).ToString)

		' Row 4 is skipped. Part 16 starts at row 5, and the 16A to 16C ids run from 11900 to
		' 12100.
		theMap.AddMappingRulesForMultipleColumnsInASingleRow(Function(number) String.Format("798.201109.16A.{0}", number), 1, 11900, 5, 1, 12)
		theMap.AddMappingRule("798.201109.16A.13", 11913, Function(table) (From item In table.Rows(5).ItemArray.Skip(1).Take(12) Select WrapDbNullValueWithDouble(item)).Sum().ToString)
		theMap.AddMappingRulesForMultipleColumnsInASingleRow(Function(number) String.Format("798.201109.16B.{0}", number), 1, 12000, 6, 1, 12)
		theMap.AddMappingRule("798.201109.16B.13", 12013, Function(table) (From item In table.Rows(6).ItemArray.Skip(1).Take(12) Select WrapDbNullValueWithDouble(item)).Sum().ToString)
		theMap.AddMappingRulesForMultipleColumnsInASingleRow(Function(number) String.Format("798.201109.16C.{0}", number), 1, 12100, 7, 1, 12)
		theMap.AddMappingRule("798.201109.16C.13", 12113, Function(table) (From item In table.Rows(7).ItemArray.Skip(1).Take(12) Select WrapDbNullValueWithDouble(item)).Sum().ToString)
		' 16D per month is rows 5 + 6 + 7. For example, 40 + 10 + 0 gives "50".
		theMap.AddMappingRulesForCalculatedRow(Function(number) String.Format("798.201109.16D.{0}", number), 1, 12200, 1, 12, Function(table, column) (WrapDbNullValueWithDouble(table.Rows(5).ItemArray(column)) + WrapDbNullValueWithDouble(table.Rows(6).ItemArray(column)) + WrapDbNullValueWithDouble(table.Rows(7).ItemArray(column))).ToString())
		theMap.AddMappingRule("798.201109.16D.13", 12213, Function(table) (Convert.ToDouble(theMap("798.201109.16D.1").Rule(table)) + Convert.ToDouble(theMap("798.201109.16D.2").Rule(table)) + Convert.ToDouble(theMap("798.201109.16D.3").Rule(table)) + Convert.ToDouble(theMap("798.201109.16D.4").Rule(table)) + Convert.ToDouble(theMap("798.201109.16D.5").Rule(table)) + Convert.ToDouble(theMap("798.201109.16D.6").Rule(table)) + Convert.ToDouble(theMap("798.201109.16D.7").Rule(table)) + Convert.ToDouble(theMap("798.201109.16D.8").Rule(table)) + Convert.ToDouble(theMap("798.201109.16D.9").Rule(table)) + Convert.ToDouble(theMap("798.201109.16D.10").Rule(table)) + Convert.ToDouble(theMap("798.201109.16D.11").Rule(table)) + Convert.ToDouble(theMap("798.201109.16D.12").Rule(table))).ToString)
		' Row 9 feeds field 17 directly, after row 8 is skipped.
		theMap.AddMappingRulesForMultipleColumnsInASingleRow(Function(number) String.Format("798.201109.17.{0}", number), 1, 12300, 9, 1, 12)
		theMap.AddMappingRule("798.201109.17.13", 12313, Function(table) (From item In table.Rows(9).ItemArray.Skip(1).Take(12) Select WrapDbNullValueWithDouble(item)).Sum().ToString)
		' For months 1 to numberOfReportedMonths, field 18 adds the same eight rows used by 15E,
		' 16D and 17, so it equals 15E + 16D + 17 for that month. For example, 200 + 50 + 20 gives
		' "270". If numberOfReportedMonths is 0, this call covers no months.
		theMap.AddMappingRulesForCalculatedRow(Function(number) String.Format("798.201109.18.{0}", number), 1, 12400, 1, numberOfReportedMonths, Function(table, column) (WrapDbNullValueWithDouble(table.Rows(0).ItemArray(column)) + WrapDbNullValueWithDouble(table.Rows(1).ItemArray(column)) + WrapDbNullValueWithDouble(table.Rows(2).ItemArray(column)) + WrapDbNullValueWithDouble(table.Rows(3).ItemArray(column)) + WrapDbNullValueWithDouble(table.Rows(5).ItemArray(column)) + WrapDbNullValueWithDouble(table.Rows(6).ItemArray(column)) + WrapDbNullValueWithDouble(table.Rows(7).ItemArray(column)) + WrapDbNullValueWithDouble(table.Rows(9).ItemArray(column))).ToString)
		' Months after numberOfReportedMonths come from table row 10 instead of being summed. For
		' example, with 9 reported months, months 10 to 12 are copied from row 10. Together with
		' the rule above, each of 18.1 to 18.12 is defined exactly once. This holds only while
		' numberOfReportedMonths is between 0 and 12.
		theMap.AddMappingRulesForMultipleColumnsInASingleRow(Function(number) String.Format("798.201109.18.{0}", number), numberOfReportedMonths + 1, 12450, 10, numberOfReportedMonths + 1, 12 - numberOfReportedMonths)
		' This sums 18.1 to 18.12 whether each month was calculated or copied from row 10. It
		' fails if either range above leaves a month key undefined.
		theMap.AddMappingRule("798.201109.18.13", 12475, Function(table) (Convert.ToDouble(theMap("798.201109.18.1").Rule(table)) + Convert.ToDouble(theMap("798.201109.18.2").Rule(table)) + Convert.ToDouble(theMap("798.201109.18.3").Rule(table)) + Convert.ToDouble(theMap("798.201109.18.4").Rule(table)) + Convert.ToDouble(theMap("798.201109.18.5").Rule(table)) + Convert.ToDouble(theMap("798.201109.18.6").Rule(table)) + Convert.ToDouble(theMap("798.201109.18.7").Rule(table)) + Convert.ToDouble(theMap("798.201109.18.8").Rule(table)) + Convert.ToDouble(theMap("798.201109.18.9").Rule(table)) + Convert.ToDouble(theMap("798.201109.18.10").Rule(table)) + Convert.ToDouble(theMap("798.201109.18.11").Rule(table)) + Convert.ToDouble(theMap("798.201109.18.12").Rule(table))).ToString)
		Return theMap
	End Function
	''' <summary>
	''' Row 0 feeds field 19 and row 1 feeds field 20, and field 21 adds them. Rows 3 to 8 feed
	''' fields 22 to 27, and field 28 adds rows 7 and 8. Row 2 is never read in this builder. Totals
	''' 26.13, 27.13, 28.13, 20.13 and 21.13 call the month rules by key, while the other totals
	''' read the table rows directly.
	''' </summary>
	Public Shared Function BuildYearToDateNSACostsMap(ByVal tableId As Integer) As TableMap
		Dim theMap = New TableMap(tableId)

		' Row 0 feeds field 19, which uses the 12500-based ids. Its total reads the row straight
		' from the table.
		theMap.AddMappingRulesForMultipleColumnsInASingleRow(Function(number) String.Format("798.201109.19.{0}", number), 1, 12500, 0, 1, 12)
		theMap.AddMappingRule("798.201109.19.13", 12513, Function(table) (From item In table.Rows(0).ItemArray.Skip(1).Take(12) Select WrapDbNullValueWithDouble(item)).Sum().ToString)

		' These are the same twelve month cells of row 1 that the single-row helper would map.
		' They are written out one by one.
		theMap.AddMappingRule("798.201109.20.1", 12601, Function(table) WrapDbNullValueWithDouble(table.Rows(1).ItemArray(1)).ToString)
		' Each 20.x rule turns a DBNull or unparsable cell into "0", so field 20.13 below always
		' gets numeric text.
		theMap.AddMappingRule("798.201109.20.2", 12602, Function(table) WrapDbNullValueWithDouble(table.Rows(1).ItemArray(2)).ToString)
		theMap.AddMappingRule("798.201109.20.3", 12603, Function(table) WrapDbNullValueWithDouble(table.Rows(1).ItemArray(3)).ToString)
		theMap.AddMappingRule("798.201109.20.4", 12604, Function(table) WrapDbNullValueWithDouble(table.Rows(1).ItemArray(4)).ToString)
		theMap.AddMappingRule("798.201109.20.5", 12605, Function(table) WrapDbNullValueWithDouble(table.Rows(1).ItemArray(5)).ToString)
		theMap.AddMappingRule("798.201109.20.6", 12606, Function(table) WrapDbNullValueWithDouble(table.Rows(1).ItemArray(6)).ToString)
		theMap.AddMappingRule("798.201109.20.7", 12607, Function(table) WrapDbNullValueWithDouble(table.Rows(1).ItemArray(7)).ToString)
		theMap.AddMappingRule("798.201109.20.8", 12608, Function(table) WrapDbNullValueWithDouble(table.Rows(1).ItemArray(8)).ToString)
		theMap.AddMappingRule("798.201109.20.9", 12609, Function(table) WrapDbNullValueWithDouble(table.Rows(1).ItemArray(9)).ToString)
		theMap.AddMappingRule("798.201109.20.10", 12610, Function(table) WrapDbNullValueWithDouble(table.Rows(1).ItemArray(10)).ToString)
		theMap.AddMappingRule("798.201109.20.11", 12611, Function(table) WrapDbNullValueWithDouble(table.Rows(1).ItemArray(11)).ToString)
		theMap.AddMappingRule("798.201109.20.12", 12612, Function(table) WrapDbNullValueWithDouble(table.Rows(1).ItemArray(12)).ToString)
		theMap.AddMappingRule("798.201109.20.13", 12613, Function(table) (ConvertEmptyOrInvalidStringToZeroAndNumberToDouble(theMap("798.201109.20.1").Rule(table)) + ConvertEmptyOrInvalidStringToZeroAndNumberToDouble(theMap("798.201109.20.2").Rule(table)) + ConvertEmptyOrInvalidStringToZeroAndNumberToDouble(theMap("798.201109.20.3").Rule(table)) + ConvertEmptyOrInvalidStringToZeroAndNumberToDouble(theMap("798.201109.20.4").Rule(table)) + ConvertEmptyOrInvalidStringToZeroAndNumberToDouble(theMap("798.201109.20.5").Rule(table)) + ConvertEmptyOrInvalidStringToZeroAndNumberToDouble(theMap("798.201109.20.6").Rule(table)) + ConvertEmptyOrInvalidStringToZeroAndNumberToDouble(theMap("798.201109.20.7").Rule(table)) + ConvertEmptyOrInvalidStringToZeroAndNumberToDouble(theMap("798.201109.20.8").Rule(table)) + ConvertEmptyOrInvalidStringToZeroAndNumberToDouble(theMap("798.201109.20.9").Rule(table)) + ConvertEmptyOrInvalidStringToZeroAndNumberToDouble(theMap("798.201109.20.10").Rule(table)) + ConvertEmptyOrInvalidStringToZeroAndNumberToDouble(theMap("798.201109.20.11").Rule(table)) + ConvertEmptyOrInvalidStringToZeroAndNumberToDouble(theMap("798.201109.20.12").Rule(table))).ToString)
		' Field 21 per month is row 0 plus row 1, matching 19.x + 20.x. For example, 250 + 150
		' gives "400".
		theMap.AddMappingRulesForCalculatedRow(Function(number) String.Format("798.201109.21.{0}", number), 1, 12700, 1, 12, Function(table, column) (WrapDbNullValueWithDouble(table.Rows(0).ItemArray(column)) + WrapDbNullValueWithDouble(table.Rows(1).ItemArray(column))).ToString)
		' The total of field 21 adds the month rules, so it equals 19.13 + 20.13 as a number.
		theMap.AddMappingRule("798.201109.21.13", 12713, Function(table) (Convert.ToDouble(theMap("798.201109.21.1").Rule(table)) + Convert.ToDouble(theMap("798.201109.21.2").Rule(table)) + Convert.ToDouble(theMap("798.201109.21.3").Rule(table)) + Convert.ToDouble(theMap("798.201109.21.4").Rule(table)) + Convert.ToDouble(theMap("798.201109.21.5").Rule(table)) + Convert.ToDouble(theMap("798.201109.21.6").Rule(table)) + Convert.ToDouble(theMap("798.201109.21.7").Rule(table)) + Convert.ToDouble(theMap("798.201109.21.8").Rule(table)) + Convert.ToDouble(theMap("798.201109.21.9").Rule(table)) + Convert.ToDouble(theMap("798.201109.21.10").Rule(table)) + Convert.ToDouble(theMap("798.201109.21.11").Rule(table)) + Convert.ToDouble(theMap("798.201109.21.12").Rule(table))).ToString)
		' Rows 3 to 7 map to fields 22 to 26 in order, with a new hundred-block of ids for each
		' field.
		theMap.AddMappingRulesForMultipleColumnsInASingleRow(Function(number) String.Format("798.201109.22.{0}", number), 1, 12800, 3, 1, 12)
		theMap.AddMappingRule("798.201109.22.13", 12813, Function(table) (From item In table.Rows(3).ItemArray.Skip(1).Take(12) Select WrapDbNullValueWithDouble(item)).Sum().ToString)
		theMap.AddMappingRulesForMultipleColumnsInASingleRow(Function(number) String.Format("798.201109.23.{0}", number), 1, 12900, 4, 1, 12)
		theMap.AddMappingRule("798.201109.23.13", 12913, Function(table) (From item In table.Rows(4).ItemArray.Skip(1).Take(12) Select WrapDbNullValueWithDouble(item)).Sum().ToString)
		theMap.AddMappingRulesForMultipleColumnsInASingleRow(Function(number) String.Format("798.201109.24.{0}", number), 1, 13000, 5, 1, 12)
		theMap.AddMappingRule("798.201109.24.13", 13013, Function(table) (From item In table.Rows(5).ItemArray.Skip(1).Take(12) Select WrapDbNullValueWithDouble(item)).Sum().ToString)
		theMap.AddMappingRulesForMultipleColumnsInASingleRow(Function(number) String.Format("798.201109.25.{0}", number), 1, 13100, 6, 1, 12)
		theMap.AddMappingRule("798.201109.25.13", 13113, Function(table) (From item In table.Rows(6).ItemArray.Skip(1).Take(12) Select WrapDbNullValueWithDouble(item)).Sum().ToString)
		theMap.AddMappingRulesForMultipleColumnsInASingleRow(Function(number) String.Format("798.201109.26.{0}", number), 1, 13200, 7, 1, 12)
		' This total sums the month rules rather than the table row, so it always equals the sum
		' of the twelve 26.x fields.
		theMap.AddMappingRule("798.201109.26.13", 13213, Function(table) (Convert.ToDouble(theMap("798.201109.26.1").Rule(table)) + Convert.ToDouble(theMap("798.201109.26.2").Rule(table)) + Convert.ToDouble(theMap("798.201109.26.3").Rule(table)) + Convert.ToDouble(theMap("798.201109.26.4").Rule(table)) + Convert.ToDouble(theMap("798.201109.26.5").Rule(table)) + Convert.ToDouble(theMap("798.201109.26.6").Rule(table)) + Convert.ToDouble(theMap("798.201109.26.7").Rule(table)) + Convert.ToDouble(theMap("798.201109.26.8").Rule(table)) + Convert.ToDouble(theMap("798.201109.26.9").Rule(table)) + Convert.ToDouble(theMap("798.201109.26.10").Rule(table)) + Convert.ToDouble(theMap("798.201109.26.11").Rule(table)) + Convert.ToDouble(theMap("798.201109.26.12").Rule(table))).ToString)
		' Row 8 feeds field 27, and its total is built from the 27.x rules, like 26.13.
		theMap.AddMappingRulesForMultipleColumnsInASingleRow(Function(number) String.Format("798.201109.27.{0}", number), 1, 13300, 8, 1, 12)
		theMap.AddMappingRule("798.201109.27.13", 13313, Function(table) (Convert.ToDouble(theMap("798.201109.27.1").Rule(table)) + Convert.ToDouble(theMap("798.201109.27.2").Rule(table)) + Convert.ToDouble(theMap("798.201109.27.3").Rule(table)) + Convert.ToDouble(theMap("798.201109.27.4").Rule(table)) + Convert.ToDouble(theMap("798.201109.27.5").Rule(table)) + Convert.ToDouble(theMap("798.201109.27.6").Rule(table)) + Convert.ToDouble(theMap("798.201109.27.7").Rule(table)) + Convert.ToDouble(theMap("798.201109.27.8").Rule(table)) + Convert.ToDouble(theMap("798.201109.27.9").Rule(table)) + Convert.ToDouble(theMap("798.201109.27.10").Rule(table)) + Convert.ToDouble(theMap("798.201109.27.11").Rule(table)) + Convert.ToDouble(theMap("798.201109.27.12").Rule(table))).ToString)
		' Field 28 adds rows 7 and 8, the same cells behind 26.x and 27.x. For example, 60 + 40
		' gives "100" for that month.
		theMap.AddMappingRulesForCalculatedRow(Function(number) String.Format("798.201109.28.{0}", number), 1, 13400, 1, 12, Function(table, column) (WrapDbNullValueWithDouble(table.Rows(7).ItemArray(column)) + WrapDbNullValueWithDouble(table.Rows(8).ItemArray(column))).ToString)
		' Because every 28.x is 26.x + 27.x, this total equals 26.13 + 27.13 as a number.
		theMap.AddMappingRule("798.201109.28.13", 13413, Function(table) (Convert.ToDouble(theMap("798.201109.28.1").Rule(table)) + Convert.ToDouble(theMap("798.201109.28.2").Rule(table)) + Convert.ToDouble(theMap("798.201109.28.3").Rule(table)) + Convert.ToDouble(theMap("798.201109.28.4").Rule(table)) + Convert.ToDouble(theMap("798.201109.28.5").Rule(table)) + Convert.ToDouble(theMap("798.201109.28.6").Rule(table)) + Convert.ToDouble(theMap("798.201109.28.7").Rule(table)) + Convert.ToDouble(theMap("798.201109.28.8").Rule(table)) + Convert.ToDouble(theMap("798.201109.28.9").Rule(table)) + Convert.ToDouble(theMap("798.201109.28.10").Rule(table)) + Convert.ToDouble(theMap("798.201109.28.11").Rule(table)) + Convert.ToDouble(theMap("798.201109.28.12").Rule(table))).ToString)

		Return theMap
	End Function
	''' <summary>
	''' The table is one reporting column pair per line rather than twelve months. The rules form a
	''' running chain: 31 adds the 29/30 lines, 33 subtracts 32, 35 adds 34, 37 adds the 36 lines,
	''' 39 adds the 38 lines, and 41 adds 40c. Every chained field looks up its inputs by key when
	''' it runs, so the chain is recalculated from the table on each call. The ids reuse numbers
	''' from the year-to-date builder, but each builder fills its own TableMap.
	''' </summary>
	Public Shared Function BuildTransactionMap(ByVal tableId As Integer) As TableMap
		Dim theMap = New TableMap(tableId)
		' In this table, column 1 feeds the A fields and column 2 the B fields, and each C field
		' is their sum. Table rows 3, 5, 7, 10, 13, 17 and 18 are never read.
		theMap.AddMappingRule("798.201109.29.A", 12601, Function(table) WrapDbNullValueWithDouble(table.Rows(0).ItemArray(1)).ToString)
		theMap.AddMappingRule("798.201109.29.B", 12602, Function(table) WrapDbNullValueWithDouble(table.Rows(0).ItemArray(2)).ToString)
		' Skip(1).Take(2) picks columns 1 and 2, so field C is A + B from the same row. For
		' example, 40 and 60 give "100".
		theMap.AddMappingRule("798.201109.29.C", 12603, Function(table) (From item In table.Rows(0).ItemArray.Skip(1).Take(2) Select WrapDbNullValueWithDouble(item)).Sum().ToString)
		theMap.AddMappingRule("798.201109.30a.B", 12702, Function(table) WrapDbNullValueWithDouble(table.Rows(1).ItemArray(2)).ToString)
		theMap.AddMappingRule("798.201109.30a.C", 12703, Function(table) WrapDbNullValueWithDouble(table.Rows(1).ItemArray(2)).ToString)
		theMap.AddMappingRule("798.201109.30b.A", 12801, Function(table) WrapDbNullValueWithDouble(table.Rows(2).ItemArray(1)).ToString)
		theMap.AddMappingRule("798.201109.30b.B", 12802, Function(table) WrapDbNullValueWithDouble(table.Rows(2).ItemArray(2)).ToString)
		theMap.AddMappingRule("798.201109.30b.C", 12803, Function(table) (From item In table.Rows(2).ItemArray.Skip(1).Take(2) Select WrapDbNullValueWithDouble(item)).Sum().ToString)
		' 31.A has only two inputs, because 30a has no A key.
		theMap.AddMappingRule("798.201109.31.A", 12901, Function(table) (Convert.ToDouble(theMap("798.201109.29.A").Rule(table)) + Convert.ToDouble(theMap("798.201109.30b.A").Rule(table))).ToString)
		' 31.B and 31.C add all three lines, 29, 30a and 30b.
		theMap.AddMappingRule("798.201109.31.B", 12902, Function(table) (Convert.ToDouble(theMap("798.201109.29.B").Rule(table)) + Convert.ToDouble(theMap("798.201109.30a.B").Rule(table)) + Convert.ToDouble(theMap("798.201109.30b.B").Rule(table))).ToString)
		theMap.AddMappingRule("798.201109.31.C", 12903, Function(table) (Convert.ToDouble(theMap("798.201109.29.C").Rule(table)) + Convert.ToDouble(theMap("798.201109.30a.C").Rule(table)) + Convert.ToDouble(theMap("798.201109.30b.C").Rule(table))).ToString)
		theMap.AddMappingRule("798.201109.32.A", 13001, Function(table) WrapDbNullValueWithDouble(table.Rows(4).ItemArray(1)).ToString)
		theMap.AddMappingRule("798.201109.32.B", 13002, Function(table) WrapDbNullValueWithDouble(table.Rows(4).ItemArray(2)).ToString)
		theMap.AddMappingRule("798.201109.32.C", 13003, Function(table) (From item In table.Rows(4).ItemArray.Skip(1).Take(2) Select WrapDbNullValueWithDouble(item)).Sum().ToString)
		theMap.AddMappingRule("798.201109.33.A", 13101, Function(table) (Convert.ToDouble(theMap("798.201109.31.A").Rule(table)) - Convert.ToDouble(theMap("798.201109.32.A").Rule(table))).ToString)
		theMap.AddMappingRule("798.201109.33.B", 13102, Function(table) (Convert.ToDouble(theMap("798.201109.31.B").Rule(table)) - Convert.ToDouble(theMap("798.201109.32.B").Rule(table))).ToString)
		theMap.AddMappingRule("798.201109.33.C", 13103, Function(table) (Convert.ToDouble(theMap("798.201109.31.C").Rule(table)) - Convert.ToDouble(theMap("798.201109.32.C").Rule(table))).ToString)
		theMap.AddMappingRule("798.201109.34.A", 13201, Function(table) WrapDbNullValueWithDouble(table.Rows(6).ItemArray(1)).ToString)
		theMap.AddMappingRule("798.201109.34.B", 13202, Function(table) WrapDbNullValueWithDouble(table.Rows(6).ItemArray(2)).ToString)
		theMap.AddMappingRule("798.201109.34.C", 13203, Function(table) (From item In table.Rows(6).ItemArray.Skip(1).Take(2) Select WrapDbNullValueWithDouble(item)).Sum().ToString)
		theMap.AddMappingRule("798.201109.35.A", 13301, Function(table) (Convert.ToDouble(theMap("798.201109.33.A").Rule(table)) + Convert.ToDouble(theMap("798.201109.34.A").Rule(table))).ToString)
		theMap.AddMappingRule("798.201109.35.B", 13302, Function(table) (Convert.ToDouble(theMap("798.201109.33.B").Rule(table)) + Convert.ToDouble(theMap("798.201109.34.B").Rule(table))).ToString)
		theMap.AddMappingRule("798.201109.35.C", 13303, Function(table) (Convert.ToDouble(theMap("798.201109.33.C").Rule(table)) + Convert.ToDouble(theMap("798.201109.34.C").Rule(table))).ToString)
		theMap.AddMappingRule("798.201109.36a.A", 13401, Function(table) WrapDbNullValueWithDouble(table.Rows(8).ItemArray(1)).ToString)
		theMap.AddMappingRule("798.201109.36a.B", 13402, Function(table) WrapDbNullValueWithDouble(table.Rows(8).ItemArray(2)).ToString)
		theMap.AddMappingRule("798.201109.36a.C", 13403, Function(table) (From item In table.Rows(8).ItemArray.Skip(1).Take(2) Select WrapDbNullValueWithDouble(item)).Sum().ToString)
		theMap.AddMappingRule("798.201109.36b.A", 13501, Function(table) WrapDbNullValueWithDouble(table.Rows(9).ItemArray(1)).ToString)
		theMap.AddMappingRule("798.201109.36b.B", 13502, Function(table) WrapDbNullValueWithDouble(table.Rows(9).ItemArray(2)).ToString)
		theMap.AddMappingRule("798.201109.36b.C", 13503, Function(table) (From item In table.Rows(9).ItemArray.Skip(1).Take(2) Select WrapDbNullValueWithDouble(item)).Sum().ToString)
		theMap.AddMappingRule("798.201109.37.A", 13601, Function(table) (Convert.ToDouble(theMap("798.201109.35.A").Rule(table)) + Convert.ToDouble(theMap("798.201109.36a.A").Rule(table)) + Convert.ToDouble(theMap("798.201109.36b.A").Rule(table))).ToString)
		theMap.AddMappingRule("798.201109.37.B", 13602, Function(table) (Convert.ToDouble(theMap("798.201109.35.B").Rule(table)) + Convert.ToDouble(theMap("798.201109.36a.B").Rule(table)) + Convert.ToDouble(theMap("798.201109.36b.B").Rule(table))).ToString)
		' Every C field equals A + B, including 30a.C where A is absent. Adding 37.A and 37.B
		' therefore matches the sum of the C fields above.
		theMap.AddMappingRule("798.201109.37.C", 13603, Function(table) (Convert.ToDouble(theMap("798.201109.37.A").Rule(table)) + Convert.ToDouble(theMap("798.201109.37.B").Rule(table))).ToString)

		' 38a has no A field. Unlike 30a.C, 38a.C sums columns 1 and 2 of row 11, so a column 1
		' value there is counted in 38a.C and 39.C but in no A field.
		theMap.AddMappingRule("798.201109.38a.B", 13702, Function(table) WrapDbNullValueWithDouble(table.Rows(11).ItemArray(2)).ToString)
		theMap.AddMappingRule("798.201109.38a.C", 13703, Function(table) (From item In table.Rows(11).ItemArray.Skip(1).Take(2) Select WrapDbNullValueWithDouble(item)).Sum().ToString)

		' 38b reads row 12 in both columns and gives its C as their sum.
		theMap.AddMappingRule("798.201109.38b.A", 13801, Function(table) WrapDbNullValueWithDouble(table.Rows(12).ItemArray(1)).ToString)
		theMap.AddMappingRule("798.201109.38b.B", 13802, Function(table) WrapDbNullValueWithDouble(table.Rows(12).ItemArray(2)).ToString)
		theMap.AddMappingRule("798.201109.38b.C", 13803, Function(table) (From item In table.Rows(12).ItemArray.Skip(1).Take(2) Select WrapDbNullValueWithDouble(item)).Sum().ToString)

		' 39.A adds only 38b.A because 38a has no A key. 39.B and 39.C add both 38 lines.
		theMap.AddMappingRule("798.201109.39.A", 13901, Function(table) (Convert.ToDouble(theMap("798.201109.37.A").Rule(table)) + Convert.ToDouble(theMap("798.201109.38b.A").Rule(table))).ToString)
		theMap.AddMappingRule("798.201109.39.B", 13902, Function(table) (Convert.ToDouble(theMap("798.201109.37.B").Rule(table)) + Convert.ToDouble(theMap("798.201109.38a.B").Rule(table)) + Convert.ToDouble(theMap("798.201109.38b.B").Rule(table))).ToString)
		theMap.AddMappingRule("798.201109.39.C", 13903, Function(table) (Convert.ToDouble(theMap("798.201109.37.C").Rule(table)) + Convert.ToDouble(theMap("798.201109.38a.C").Rule(table)) + Convert.ToDouble(theMap("798.201109.38b.C").Rule(table))).ToString)

		' Rows 14, 15 and 16 feed 40a, 40b and 40c. Each reads columns 1 and 2 and gives C as
		' their sum.
		theMap.AddMappingRule("798.201109.40a.A", 14001, Function(table) WrapDbNullValueWithDouble(table.Rows(14).ItemArray(1)).ToString)
		theMap.AddMappingRule("798.201109.40a.B", 14002, Function(table) WrapDbNullValueWithDouble(table.Rows(14).ItemArray(2)).ToString)
		theMap.AddMappingRule("798.201109.40a.C", 14003, Function(table) (From item In table.Rows(14).ItemArray.Skip(1).Take(2) Select WrapDbNullValueWithDouble(item)).Sum().ToString)
		theMap.AddMappingRule("798.201109.40b.A", 14101, Function(table) WrapDbNullValueWithDouble(table.Rows(15).ItemArray(1)).ToString)
		theMap.AddMappingRule("798.201109.40b.B", 14102, Function(table) WrapDbNullValueWithDouble(table.Rows(15).ItemArray(2)).ToString)
		theMap.AddMappingRule("798.201109.40b.C", 14103, Function(table) (From item In table.Rows(15).ItemArray.Skip(1).Take(2) Select WrapDbNullValueWithDouble(item)).Sum().ToString)
		theMap.AddMappingRule("798.201109.40c.A", 14201, Function(table) WrapDbNullValueWithDouble(table.Rows(16).ItemArray(1)).ToString)
		theMap.AddMappingRule("798.201109.40c.B", 14202, Function(table) WrapDbNullValueWithDouble(table.Rows(16).ItemArray(2)).ToString)
		theMap.AddMappingRule("798.201109.40c.C", 14203, Function(table) (From item In table.Rows(16).ItemArray.Skip(1).Take(2) Select WrapDbNullValueWithDouble(item)).Sum().ToString)

		theMap.AddMappingRule("798.201109.41.A", 14301, Function(table) (Convert.ToDouble(theMap("798.201109.39.A").Rule(table)) + Convert.ToDouble(theMap("798.201109.40c.A").Rule(table))).ToString)
		theMap.AddMappingRule("798.201109.41.B", 14302, Function(table) (Convert.ToDouble(theMap("798.201109.39.B").Rule(table)) + Convert.ToDouble(theMap("798.201109.40c.B").Rule(table))).ToString)
		theMap.AddMappingRule("798.201109.41.C", 14303, Function(table) (Convert.ToDouble(theMap("798.201109.39.C").Rule(table)) + Convert.ToDouble(theMap("798.201109.40c.C").Rule(table))).ToString)

		theMap.AddMappingRule("798.201109.42.A", 14401, Function(table) WrapDbNullValueWithDouble(table.Rows(19).ItemArray(1)).ToString)
		theMap.AddMappingRule("798.201109.42.B", 14402, Function(table) WrapDbNullValueWithDouble(table.Rows(19).ItemArray(2)).ToString)
		theMap.AddMappingRule("798.201109.42.C", 14403, Function(table) (From item In table.Rows(19).ItemArray.Skip(1).Take(2) Select WrapDbNullValueWithDouble(item)).Sum().ToString)

		theMap.AddMappingRule("798.201109.43.B", 14502, Function(table) WrapDbNullValueWithDouble(table.Rows(20).ItemArray(2)).ToString)
		theMap.AddMappingRule("798.201109.43.C", 14503, Function(table) (From item In table.Rows(20).ItemArray.Skip(1).Take(2) Select WrapDbNullValueWithDouble(item)).Sum().ToString)

		' 44.C is the only rule here that reads column 3. It takes the value as it is rather than
		' adding other columns.
		theMap.AddMappingRule("798.201109.44.C", 14603, Function(table) WrapDbNullValueWithDouble(table.Rows(21).ItemArray(3)).ToString)

		Return theMap
	End Function
	''' <summary>
	''' A DBNull cell or text that Double.TryParse rejects becomes 0. TryParse follows the current
	''' culture, and under en-US "1,234.5" becomes 1234.5. A Nothing value throws on GetType before
	''' any check.
	''' </summary>
	Private Shared Function WrapDbNullValueWithDouble(ByVal value As Object) As Double
		' The type test turns a DBNull cell into the text "0" before parsing. Any other value is
		' parsed from its ToString text, so a boxed number takes the same path as a string.
		Dim stringValue As String = If(value.GetType() Is GetType(DBNull), "0", value.ToString())
		Dim newValue As Double
		' Text that TryParse rejects, such as letters or an empty string, falls through to the
		' return of 0 below instead of throwing.
		If (Double.TryParse(stringValue, newValue)) Then
			Return newValue
		End If
		Return 0
	End Function
	''' <summary>
	''' Empty text or text that does not parse becomes 0. A Nothing value throws on ToString.
	''' </summary>
	Private Shared Function ConvertEmptyOrInvalidStringToZeroAndNumberToDouble(ByVal value As Object) As Double
		' The rules' Double.ToString text and this TryParse both use the current culture, so a
		' rule result parses back to the same number.
		Dim stringValue As String = value.ToString()
		' Text that is empty after ToString is replaced by "0" before parsing.
		Dim valueToConvert As String = If(String.IsNullOrEmpty(stringValue), "0", value.ToString())
		Dim newValue As Double
		' A failed parse returns 0, so one bad month adds nothing to the 20.13 total instead of
		' stopping it.
		If (Double.TryParse(valueToConvert, newValue)) Then
			Return newValue
		End If
		Return 0
	End Function
End Class
