' Builds the anthropometric (height and weight) section of the care-plan flow document held in
' m_FlowDoc, as one part of the IndividualDetailedCarePlanVM partial class. SetAnthro first writes
' a clickable heading whose hyperlink calls EditAnthropometric, then a shared summary table, then
' a woman block and a child block, each guarded by whether Woman or Child is set. The woman block
' reads contacts from m_IndividualDetailedCarePlanData, which is built from m_Individual on first
' use. It adds a weight-in-pregnancy table for pregnant women, or delivery and current-weight rows
' otherwise. The child block builds a synthetic birth-measurement contact from the pregnancy
' outcome, merges it into the stored contact history, and emits a length table, a weight table and
' a parental BMI line. Every block appends to m_FlowDoc in turn, so the printed layout follows the
' order of steps inside SetAnthro, and most missing values print as "(No Data)" cells.
#Region " Imports "

Imports Tormevo.Common.WebServices.Dtos
Imports System.Printing
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Media
Imports Tormevo.Utility.Interfaces
Imports Tormevo.Common
Imports System.Windows.Xps.Packaging
Imports System.Collections.ObjectModel
Imports Tormevo.Model
#End Region

Partial Public Class IndividualDetailedCarePlanVM
    Inherits ViewModelBase


#Region "Form Methods"

    ''' <summary>
    ''' Appends the whole anthropometric section to m_FlowDoc and returns nothing. Nothing in the
    ''' method clears the document first, so each call adds the heading and its tables again. Woman
    ''' and Child are each optional: when both are Nothing, the result is the heading plus an empty
    ''' summary table. When a block finds no contact history, it adds a one-item "(No Data)" list in
    ''' place of its history tables.
    ''' </summary>
    Private Sub SetAnthro()
#Region "Anthro"

        ' The heading paragraph is underlined as a whole, so the decoration also runs under the
        ' hyperlink text inside it.
        Dim Paragraph As New Paragraph()
        Paragraph.FontSize = 14
        Paragraph.TextAlignment = TextAlignment.Left
        Paragraph.TextDecorations = TextDecorations.Underline
        Dim AnthroLabel As New Hyperlink(New Run("Anthropometric"))
        AnthroLabel.FontSize = 14
        AnthroLabel.Foreground = Brushes.RoyalBlue
        ' The hyperlink has no NavigateUri; its Click routed event is the only thing that acts on
        ' it, calling EditAnthropometric to publish the member and move to the editing page.
        AnthroLabel.AddHandler(Hyperlink.ClickEvent, New RoutedEventHandler(AddressOf EditAnthropometric))
        Paragraph.Inlines.Add(New Bold(AnthroLabel))
        ' The heading is added first, so every table and list below renders after it in document
        ' order.
        m_FlowDoc.Blocks.Add(Paragraph)

        Dim AnthroTable1 As New Table()
        ' The table goes into the document before it has rows. Rows added later, including
        ' the delivery-weight rows of the woman block and the birth rows of the child block,
        ' still render under the heading and above any table added afterwards.
        m_FlowDoc.Blocks.Add(AnthroTable1)
        ' Font size and alignment set on the table are inherited by the summary cells added later,
        ' since none of those cells set their own size.
        AnthroTable1.FontSize = 12
        AnthroTable1.TextAlignment = TextAlignment.Left
        Dim ColumnCount As Int32 = 4
        Dim AnthroTableRow1 As TableRow
        ' The loop runs from 0 to ColumnCount inclusive, so ColumnCount 4 gives five columns,
        ' while the summary rows fill four cells each: label, value, label, value.
        For i As Int32 = 0 To ColumnCount
            AnthroTable1.Columns.Add(New TableColumn())
        Next
        ' These are the pre-pregnancy and delivery weights used for the total-gain cell of
        ' the delivery rows below. Both stay Nothing unless their rows are emitted.
        Dim woman_anthro1 As Weight = Nothing
        Dim woman_anthro2 As Weight = Nothing
        ' Every row of the summary table lives in this single row group, and the code below
        ' indexes it by position, so it must exist before any row is added.
        AnthroTable1.RowGroups.Add(New TableRowGroup())
        ' This first value is only a placeholder: each branch below points AnthroTableRow1 at a
        ' row inside a table before adding cells to it.
        AnthroTableRow1 = New TableRow
        'First Woman Section
        Dim WomanAnthropometricContactItems As ObservableCollection(Of WomanAnthropometricContactHistoryItemVM)
        ' With no Woman, the Else is empty, so the woman block adds neither rows nor a "(No Data)"
        ' list.
        If Not Woman Is Nothing Then
            WomanAnthropometricContactItems = New ObservableCollection(Of WomanAnthropometricContactHistoryItemVM)
            ' Reading the property builds the care-plan data from m_Individual on first use and
            ' reuses it afterwards.
            Dim contactItems As List(Of WomanAnthropometricContactHistoryItem) = m_IndividualDetailedCarePlanData.WomanAnthropometricContactHistoryItems
            ' An empty or missing contact list goes to the "(No Data)" list in the Else below.
            If (Not contactItems Is Nothing AndAlso contactItems.Count > 0) Then
                Dim HasAnthroMeasurements As Boolean = True
                For Each contact As WomanAnthropometricContactHistoryItem In contactItems
                    ' Each stored contact is wrapped in a view model, which supplies the formatted
                    ' Height, Weight and gain texts that the cells below print.
                    WomanAnthropometricContactItems.Add(New WomanAnthropometricContactHistoryItemVM(contact))
                Next
                ' The contacts are re-sorted ascending by MeasurementDate, so .Last in the
                ' date-of-measurement, height and current-weight cells always reads the newest
                ' measurement. The weight-in-pregnancy table below lists rows oldest first.
                WomanAnthropometricContactItems = New ObservableCollection(Of WomanAnthropometricContactHistoryItemVM)(WomanAnthropometricContactItems.OrderBy(Function(_a) _a.MeasurementDate))
                ' OrderBy is ascending and Last is taken, so this is the entry with the
                ' latest MeasurementDate. The history must hold at least one entry, because
                ' Last throws on an empty sequence and there is no Try around this line.
                Dim LastAnthroMeasure As WomanAnthropometricContactHistoryItem = Woman.GetAnthropometricContactHistoryForWoman().OrderBy(Function(_ACH) _ACH.CurrentAnthropometricContact.MeasurementDate).Select(Function(_ACH) _ACH).Last()
                ' A deferred reason ID that is missing or not positive means measurements were
                ' taken, so the measurement rows are built. A positive ID, say 3, switches to the
                ' Deferred Reason rows instead. OrElse stops before the comparison when the ID has
                ' no value.
                If Not LastAnthroMeasure.CurrentAnthropometricContact.lkHeightWeightDeferredReasonID.HasValue OrElse LastAnthroMeasure.CurrentAnthropometricContact.lkHeightWeightDeferredReasonID <= 0 Then
                    ' The pre-pregnancy row appears only for a current pregnancy whose recorded
                    ' weight has more than zero whole pounds. A weight of 0 lb with some ounces
                    ' counts as missing, and the date row takes row 0.
                    If Not m_WomanPregnancy Is Nothing AndAlso Not m_WomanPregnancy.PrePregnancyWeight Is Nothing AndAlso m_WomanPregnancy.PrePregnancyWeight.Pounds > 0 Then
                        AnthroTable1.RowGroups(0).Rows.Add(New TableRow)
                        ' The table has had no rows until now, so index 0 is the row just added.
                        AnthroTableRow1 = AnthroTable1.RowGroups(0).Rows(0)
                        AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Pre-pregnancy Weight:")))))
                        Dim columnindex As Int32 = 1
                        If Not m_WomanPregnancy.PrePregnancyWeight Is Nothing Then
                            ' Trim turns the ounces into text before formatting; a weight of 140
                            ' pounds and 8 ounces prints as "140 lb, 8 oz".
                            Dim PPWeightOz As String = Trim(m_WomanPregnancy.PrePregnancyWeight.Ounces)
                            PPWeightOz = $"{m_WomanPregnancy.PrePregnancyWeight.Pounds} lb, {PPWeightOz} oz"
                            Try
                                AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run(PPWeightOz))))
                                ' This stores the pre-pregnancy weight so the total-gain cell
                                ' below can subtract it from the delivery weight.
                                woman_anthro1 = m_WomanPregnancy.PrePregnancyWeight
                            Catch ex As Exception
                                ' If adding the formatted weight fails, a "(No Data)" cell keeps
                                ' the row at four cells, and woman_anthro1 stays Nothing because
                                ' the assignment is skipped.
                                AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run("(No Data)"))))
                            End Try
                        End If
                        AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Pre-pregnancy BMI:")))))
                        Dim PPBMI As Decimal? = m_WomanPregnancy.PrePregnancyBMI
                        ' PrePregnancyBMI is nullable: a value prints with Decimal's own
                        ' formatting, such as 22.4, and no value prints "(No Data)".
                        AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run(If(PPBMI.HasValue, PPBMI.Value.ToString(), "(No Data)")))))
                        AnthroTable1.RowGroups(0).Rows.Add(New TableRow)
                        ' The date-of-measurement row goes second, at index 1, beneath the
                        ' pre-pregnancy row.
                        AnthroTableRow1 = AnthroTable1.RowGroups(0).Rows(1)
                    Else
                        AnthroTable1.RowGroups(0).Rows.Add(New TableRow)
                        ' Without a usable pre-pregnancy weight, the date and height cells take
                        ' the table's first row.
                        AnthroTableRow1 = AnthroTable1.RowGroups(0).Rows(0)
                    End If
                    AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Date of Measurement:")))))
                    Try
                        ' The date comes from the newest entry of the sorted view-model list, not
                        ' from LastAnthroMeasure, which is picked from Woman's own history. Any
                        ' failure converting or reading it leaves a "(No Data)" cell, so the row
                        ' keeps its four cells.
                        AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run(CDate(WomanAnthropometricContactItems.Last.MeasurementDate).ToShortDateString()))))
                    Catch ex As Exception
                        AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run("(No Data)"))))
                    End Try
                    AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Height:")))))
                    Try
                        ' Height prints as the view model's text for the newest contact; the Catch
                        ' keeps the cell count even when that read fails.
                        AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run(WomanAnthropometricContactItems.Last.Height))))
                    Catch ex As Exception
                        AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run("(No Data)"))))
                    End Try
                Else
                    AnthroTable1.RowGroups(0).Rows.Add(New TableRow)
                    AnthroTableRow1 = AnthroTable1.RowGroups(0).Rows(0)
                    ' In the deferred case the label sits alone in row 0 and the reason name goes
                    ' into row 1, so the name prints under its label rather than beside it.
                    AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Deferred Reason:")))))
                    AnthroTable1.RowGroups(0).Rows.Add(New TableRow)
                    AnthroTableRow1 = AnthroTable1.RowGroups(0).Rows(1)
                    AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run(LastAnthroMeasure.CurrentAnthropometricContact.HeightWeightDeferredReason.Name))))
                End If
                'I only want to show a pregnancy table for flagged women.
                If Woman.WicCategory = WicCategory.Pregnant Then
                    ' Row 0 of this table is the header, so data rows start at index 1.
                    Dim RowCounter As Int32 = 1
                    If Not WomanAnthropometricContactItems Is Nothing AndAlso WomanAnthropometricContactItems.Count > 0 Then
                        ' The table is added to the document as soon as it is made, so it renders
                        ' directly after the summary table and before anything added later.
                        Dim WeightInPregnancyTable As New Table()
                        m_FlowDoc.Blocks.Add(WeightInPregnancyTable)
                        WeightInPregnancyTable.FontSize = 12
                        WeightInPregnancyTable.TextAlignment = TextAlignment.Left
                        WeightInPregnancyTable.Padding = New Thickness(0.0)
                        Dim tablecell As New TableCell
                        ' 0 To 5 gives six columns for the five cells each row carries.
                        ColumnCount = 5
                        For i As Int32 = 0 To ColumnCount
                            WeightInPregnancyTable.Columns.Add(New TableColumn())
                        Next
                        WeightInPregnancyTable.RowGroups.Add(New TableRowGroup())
                        WeightInPregnancyTable.RowGroups(0).Rows.Add(New TableRow())
                        AnthroTableRow1 = WeightInPregnancyTable.RowGroups(0).Rows(0)
                        ' Each header cell follows the same pattern: a paragraph with zero margin
                        ' and padding inside a cell with a 1.0 black border, so the cells draw a
                        ' grid with no extra spacing.
                        Dim cellparagraph As New Paragraph
                        cellparagraph.Inlines.Add(New Run("Date of Measurement"))
                        cellparagraph.Margin = New Thickness(0.0)
                        cellparagraph.Padding = New Thickness(0.0)
                        tablecell = New TableCell()
                        tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                        tablecell.BorderThickness = New Thickness(1.0)
                        tablecell.Blocks.Add(cellparagraph)
                        AnthroTableRow1.Cells.Add(tablecell)
                        cellparagraph = New Paragraph()
                        cellparagraph.Inlines.Add(New Run("Weight"))
                        cellparagraph.Margin = New Thickness(0.0)
                        cellparagraph.Padding = New Thickness(0.0)
                        tablecell = New TableCell()
                        tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                        tablecell.BorderThickness = New Thickness(1.0)
                        tablecell.Blocks.Add(cellparagraph)
                        AnthroTableRow1.Cells.Add(tablecell)
                        cellparagraph = New Paragraph()
                        cellparagraph.Inlines.Add(New Run("Weight Change"))
                        cellparagraph.Margin = New Thickness(0.0)
                        cellparagraph.Padding = New Thickness(0.0)
                        tablecell = New TableCell()
                        tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                        tablecell.BorderThickness = New Thickness(1.0)
                        tablecell.Blocks.Add(cellparagraph)
                        AnthroTableRow1.Cells.Add(tablecell)
                        cellparagraph = New Paragraph()
                        cellparagraph.Inlines.Add(New Run("Expected Weight Gain"))
                        cellparagraph.Margin = New Thickness(0.0)
                        cellparagraph.Padding = New Thickness(0.0)
                        tablecell = New TableCell()
                        tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                        tablecell.BorderThickness = New Thickness(1.0)
                        tablecell.Blocks.Add(cellparagraph)
                        AnthroTableRow1.Cells.Add(tablecell)
                        cellparagraph = New Paragraph()
                        cellparagraph.Inlines.Add(New Run("Difference Between Actual and Expected Gain"))
                        cellparagraph.Margin = New Thickness(0.0)
                        cellparagraph.Padding = New Thickness(0.0)
                        tablecell = New TableCell()
                        tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                        tablecell.BorderThickness = New Thickness(1.0)
                        tablecell.Blocks.Add(cellparagraph)
                        AnthroTableRow1.Cells.Add(tablecell)

                        ' Rows follow the ascending sort, with the oldest measurement at the top.
                        ' Rows.Add appends and RowCounter then names that new row: with three
                        ' contacts, the data rows are 1, 2 and 3.
                        For Each w As WomanAnthropometricContactHistoryItemVM In WomanAnthropometricContactItems
                            WeightInPregnancyTable.RowGroups(0).Rows.Add(New TableRow)
                            AnthroTableRow1 = WeightInPregnancyTable.RowGroups(0).Rows(RowCounter)
                            cellparagraph = New Paragraph
                            ' This CDate has no Try around it, unlike the summary date cell, so a
                            ' MeasurementDate that cannot convert raises an exception out of
                            ' SetAnthro.
                            cellparagraph.Inlines.Add(New Run(CDate(w.MeasurementDate).ToShortDateString))
                            cellparagraph.Margin = New Thickness(0.0)
                            cellparagraph.Padding = New Thickness(0.0)
                            tablecell = New TableCell()
                            tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                            tablecell.BorderThickness = New Thickness(1.0)
                            tablecell.Blocks.Add(cellparagraph)
                            AnthroTableRow1.Cells.Add(tablecell)
                            cellparagraph = New Paragraph
                            cellparagraph.Inlines.Add(New Run(w.Weight))
                            cellparagraph.Margin = New Thickness(0.0)
                            cellparagraph.Padding = New Thickness(0.0)
                            tablecell = New TableCell()
                            tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                            tablecell.BorderThickness = New Thickness(1.0)
                            tablecell.Blocks.Add(cellparagraph)
                            AnthroTableRow1.Cells.Add(tablecell)
                            cellparagraph = New Paragraph
                            ' The gain columns print the view model's own text; this method does
                            ' no arithmetic on them, so their rules live in
                            ' WomanAnthropometricContactHistoryItemVM.
                            cellparagraph.Inlines.Add(New Run(w.TotalWeightGain))
                            cellparagraph.Margin = New Thickness(0.0)
                            cellparagraph.Padding = New Thickness(0.0)
                            tablecell = New TableCell()
                            tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                            tablecell.BorderThickness = New Thickness(1.0)
                            tablecell.Blocks.Add(cellparagraph)
                            AnthroTableRow1.Cells.Add(tablecell)
                            cellparagraph = New Paragraph
                            cellparagraph.Inlines.Add(New Run(w.ExpectedWeightGain))
                            cellparagraph.Margin = New Thickness(0.0)
                            cellparagraph.Padding = New Thickness(0.0)
                            tablecell = New TableCell()
                            tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                            tablecell.BorderThickness = New Thickness(1.0)
                            tablecell.Blocks.Add(cellparagraph)
                            AnthroTableRow1.Cells.Add(tablecell)
                            cellparagraph = New Paragraph
                            cellparagraph.Inlines.Add(New Run(w.DifferencweBetweenWeightGainAndExpected))
                            cellparagraph.Margin = New Thickness(0.0)
                            cellparagraph.Padding = New Thickness(0.0)
                            tablecell = New TableCell()
                            tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                            tablecell.BorderThickness = New Thickness(1.0)
                            tablecell.Blocks.Add(cellparagraph)
                            AnthroTableRow1.Cells.Add(tablecell)
                            RowCounter += 1
                        Next
                    End If
                End If
                ' This test is separate from the deferred test above, so a non-pregnant woman with
                ' a deferred measurement still gets the delivery and current-weight rows after the
                ' Deferred Reason rows.
                If Not Woman.WicCategory = WicCategory.Pregnant Then
                    ' Woman.Pregnancies only gates the block; the values shown come from
                    ' m_WomanPregnancy, the contact list and Woman.Application.
                    If Not Woman.Pregnancies Is Nothing AndAlso Woman.Pregnancies.Count > 0 Then
                        AnthroTable1.RowGroups(0).Rows.Add(New TableRow)
                        ' Rows.Count - 1 picks the row just added, whatever came before. After the
                        ' pre-pregnancy and date rows, the count becomes 3 and index 2 is used;
                        ' with only the date row, the count is 2 and index 1 is used.
                        AnthroTableRow1 = AnthroTable1.RowGroups(0).Rows(AnthroTable1.RowGroups(0).Rows.Count - 1)
                        AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Weight at Delivery:")))))
                        Try
                            ' Only whole pounds print, so 162 lb 10 oz shows "162 lbs". A missing
                            ' m_WomanPregnancy or delivery weight throws, the Catch shows "(No
                            ' Data)", and woman_anthro2 stays Nothing. A zero-pound weight shows
                            ' "(No Data)" yet is still stored in woman_anthro2.
                            AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run(If(m_WomanPregnancy.WeightAtDelivery.Pounds > 0, m_WomanPregnancy.WeightAtDelivery.Pounds.ToString + " lbs", "(No Data)")))))
                            woman_anthro2 = m_WomanPregnancy.WeightAtDelivery
                        Catch ex As Exception
                            AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run("(No Data)"))))
                        End Try
                        AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Total Weight Gained in Pregnancy:")))))
                        Try
                            ' This is the gain in whole pounds, with ounces ignored: delivery
                            ' 162 lb and pre-pregnancy 140 lb give "22 lbs". woman_anthro1 is
                            ' set only in the pre-pregnancy weight row above. When that row was
                            ' skipped, woman_anthro1 is Nothing, the subtraction throws, and the
                            ' Catch shows "(No Data)".
                            AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run(If(m_WomanPregnancy.WeightAtDelivery.Pounds > 0, (woman_anthro2.Pounds - woman_anthro1.Pounds).ToString + " lbs", "(No Data)")))))
                        Catch ex As Exception
                            AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run("(No Data)"))))
                        End Try
                        AnthroTable1.RowGroups(0).Rows.Add(New TableRow)
                        AnthroTableRow1 = AnthroTable1.RowGroups(0).Rows(AnthroTable1.RowGroups(0).Rows.Count - 1)
                        ' Current weight starts its own row after the delivery row and is paired
                        ' with the current BMI.
                        AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Current Weight:")))))
                        Try
                            ' Last is the newest contact, because the list was sorted ascending by
                            ' MeasurementDate.
                            AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run(WomanAnthropometricContactItems.Last.Weight))))
                        Catch ex As Exception
                            AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run("(No Data)"))))
                        End Try
                        AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Current BMI:")))))
                        Try
                            ' The BMI comes from the application's own anthropometric contact, not
                            ' from the contact history. If any object on that chain is Nothing,
                            ' the Catch prints "(No Data)".
                            AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run(Woman.Application.AnthropometricContact.BMI(True).ToString()))))
                        Catch ex As Exception
                            AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run("(No Data)"))))
                        End Try
                        ' A further empty row is appended at the end of this block; it carries no
                        ' cells.
                        AnthroTable1.RowGroups(0).Rows.Add(New TableRow)
                    End If
                End If
            Else
                ' With an empty or missing contact list, a bulleted "(No Data)" item follows the
                ' summary table, which the woman block leaves without rows.
                Dim list As New List
                Dim listItem As New Paragraph(New Run("(No Data)"))
                listItem.FontSize = 12
                list.ListItems.Add(New ListItem(listItem))
                m_FlowDoc.Blocks.Add(list)
            End If
        Else
        End If
#End Region
#Region "Child"

        ' The child block writes into the same summary table as the woman block and then adds its
        ' own history tables.
        If Not Child Is Nothing Then
            Dim ccg As ChildAnthropometricContact = Nothing
            Dim CCGH As ChildAnthropometricContactHistoryItem = Nothing
            ' These three variables hold the synthetic birth contact in its three forms. They stay
            ' Nothing when the application has no pregnancy outcome, and the history section
            ' checks for that before using them.
            Dim BirthCCV As ChildAnthropometricContactHistoryItemVM = Nothing
            ' Both the outcome ID and the loaded outcome must be present; with either missing, no
            ' birth or deferred rows are added to the summary table.
            If Not Child.Application.PregnancyOutcomeID Is Nothing AndAlso Not Child.Application.PregnancyOutcome Is Nothing Then
                With Child.Application.PregnancyOutcome
                    ' This synthetic contact stands for the birth measurement. Missing birth
                    ' weight or length becomes 0. Its MeasurementDate is the date of birth, so
                    ' it can be matched against stored contacts by the birth-date overwrite in
                    ' the contact loop and by the same-date check before the birth row is
                    ' added. Birth length is recorded as recumbent length.
                    ccg = New ChildAnthropometricContact With {.ChildID = Child.Application.IndividualID, .WeightInGrams = If(.BirthWeightInGrams, 0D), .HeightInCentimeters = If(.BirthLengthInCentimeters, 0D), .MeasurementDate = m_Child.DateOfBirth, .ContactDate = .CreatedDate, .Id = -1, .IsLengthRecumbent = True}
                    CCGH = New ChildAnthropometricContactHistoryItem(ccg)
                    ' BirthCCV supplies the length and weight texts of the birth cells, so they
                    ' are formatted by the same view-model type as the history rows.
                    BirthCCV = New ChildAnthropometricContactHistoryItemVM(CCGH)
                End With
                AnthroTable1.RowGroups(0).Rows.Add(New TableRow)
                ' The birth rows are placed starting from index 0 of the summary table's row
                ' group.
                AnthroTableRow1 = AnthroTable1.RowGroups(0).Rows(0)
                ' This takes the entry with the earliest MeasurementDate. It runs before the
                ' UpdatedContacts count check that guards the history tables, so an empty
                ' history gives Nothing here, and the birth values are shown.
                Dim LastAnthroMeasure As ChildAnthropometricContactHistoryItem = Child.GetAnthropometricContactHistory().OrderBy(Function(_ACH) _ACH.CurrentAnthropometricContact.MeasurementDate).Select(Function(_ACH) _ACH).FirstOrDefault()
                ' Birth rows are shown when there is no history, or when the earliest contact has
                ' a missing or non-positive deferred reason ID. A positive ID, say 2, shows the
                ' Deferred Reason rows instead.
                If LastAnthroMeasure Is Nothing OrElse Not LastAnthroMeasure.CurrentAnthropometricContact.lkHeightWeightDeferredReasonID.HasValue OrElse LastAnthroMeasure.CurrentAnthropometricContact.lkHeightWeightDeferredReasonID <= 0 Then
                    AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Birth Length:")))))
                    ' The nested checks give "(No Data)" for a missing outcome or a missing birth
                    ' length, and the Try gives it when reading BirthCCV.Height fails, so the row
                    ' always gets its value cell.
                    If Not Child.PregnancyOutcome Is Nothing Then
                        If Not Child.PregnancyOutcome.BirthLength Is Nothing Then
                            Try
                                ' The guard checks Child.PregnancyOutcome, but the value shown
                                ' comes from BirthCCV, which was built from
                                ' Child.Application.PregnancyOutcome in the With block above.
                                AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run(BirthCCV.Height))))
                            Catch ex As Exception
                                AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run("(No Data)"))))
                            End Try
                        Else
                            AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run("(No Data)"))))
                        End If
                    Else
                        AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run("(No Data)"))))
                    End If

                    ' Birth weight follows the same pattern as birth length: the guard reads
                    ' Child.PregnancyOutcome.BirthWeight, while the printed text is
                    ' BirthCCV.Weight, built from the grams value.
                    AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Birth Weight:")))))
                    If Not Child.PregnancyOutcome Is Nothing Then
                        If Not Child.PregnancyOutcome.BirthWeight Is Nothing Then
                            Dim BirthWeight As String
                            If Child.PregnancyOutcome.BirthWeight.Ounces > 0 Then
                                BirthWeight = Child.PregnancyOutcome.BirthWeight.Pounds.ToString() & " lbs " & Child.PregnancyOutcome.BirthWeight.Ounces.ToString() & "oz"
                            Else
                                BirthWeight = Child.PregnancyOutcome.BirthWeight.Pounds.ToString() & " lbs"
                            End If
                            Try
                                AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run(BirthCCV.Weight))))
                            Catch ex As Exception
                                AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run("(No Data)"))))
                            End Try
                        Else
                            AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run("(No Data)"))))
                        End If
                    Else
                        AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run("(No Data)"))))
                    End If

                    AnthroTable1.RowGroups(0).Rows.Add(New TableRow)
                    ' The discharge weight and the weeks of gestation share the second row, at
                    ' index 1.
                    AnthroTableRow1 = AnthroTable1.RowGroups(0).Rows(1)
                    AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Hospital Discharge Weight:")))))
                    If Not Child.PregnancyOutcome Is Nothing Then
                        If Not Child.PregnancyOutcome.HospitalDischargeWeight Is Nothing Then
                            Dim HDWeightOz As String = Trim(Child.PregnancyOutcome.HospitalDischargeWeight.Ounces)
                            ' The discharge weight prints pounds and ounces, such as "7 lb, 2 oz".
                            HDWeightOz = $"{Child.PregnancyOutcome.HospitalDischargeWeight.Pounds} lb, {HDWeightOz} oz"
                            Try
                                AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run(HDWeightOz))))
                            Catch ex As Exception
                                AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run("(No Data)"))))
                            End Try
                        Else
                            AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run("(No Data)"))))
                        End If
                    Else
                        ' With no outcome, this cell holds an empty Run rather than "(No Data)",
                        ' so the cell exists but prints blank.
                        AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run)))
                    End If

                    AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Weeks Gestation:")))))
                    If Not Child.PregnancyOutcome Is Nothing Then
                        If Child.PregnancyOutcome.WeeksGestation.HasValue Then
                            Try
                                ' The nullable week count prints as its number, so 38 shows as "38
                                ' weeks".
                                AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run(Child.PregnancyOutcome.WeeksGestation.ToString & " weeks"))))
                            Catch ex As Exception
                                AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run("(No Data)"))))
                            End Try
                        Else
                            AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run("(No Data)"))))
                        End If
                    Else
                        AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run("(No Data)"))))
                    End If
                Else
                    AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Deferred Reason:")))))
                    AnthroTable1.RowGroups(0).Rows.Add(New TableRow)
                    AnthroTableRow1 = AnthroTable1.RowGroups(0).Rows(1)
                    ' LastAnthroMeasure is not Nothing here, because the condition above was False
                    ' only for an existing entry with a positive reason ID. The name goes into row
                    ' 1, under its label.
                    AnthroTableRow1.Cells.Add(New TableCell(New Paragraph(New Run(LastAnthroMeasure.CurrentAnthropometricContact.HeightWeightDeferredReason.Name))))
                End If
            End If

            ' This collection is newest first because it follows the descending order of
            ' UpdatedContacts. A birth row appended after the contact loop therefore lands at
            ' the bottom, in date order.
            Dim AnthroDataHistoryItems As New ObservableCollection(Of ChildAnthropometricContactHistoryItemVM)
            ' rowCount starts at 1 because row 0 of each history table is its header; it is reset
            ' again for the weight table.
            Dim rowCount As Int32 = 1
            Dim inVM As New ChildAnthroHistoryVM(Child)
            ' This is sorted newest first by Contact.MeasurementDate. ToList fixes the order
            ' before the birth-date overwrite in the contact loop.
            Dim UpdatedContacts As List(Of ChildAnthropometricContactHistoryItem) = Child.GetAnthropometricContactHistory().Select(Function(_CH) _CH).OrderByDescending(Function(_CH) _CH.Contact.MeasurementDate).ToList()
            ' The history tables and the parental BMI line appear only when stored contacts exist.
            ' A birth outcome with no stored contacts gives just the "(No Data)" list in the Else.
            If Not UpdatedContacts Is Nothing AndAlso UpdatedContacts.Count > 0 Then

                Dim Table2 As New Table()
                ' The length table enters the document before its rows, right after the summary
                ' table and before the weight table.
                m_FlowDoc.Blocks.Add(Table2)
                Table2.FontSize = 12
                Table2.TextAlignment = TextAlignment.Left
                Table2.Padding = New Thickness(0.0)
                Dim tablecell As New TableCell
                ColumnCount = 4
                ' 0 To 4 makes five columns for the three cells each row uses.
                For i As Int32 = 0 To ColumnCount
                    Table2.Columns.Add(New TableColumn())
                Next

                Table2.RowGroups.Add(New TableRowGroup())
                Table2.RowGroups(0).Rows.Add(New TableRow())
                AnthroTableRow1 = Table2.RowGroups(0).Rows(0)
                Dim cellparagraph As New Paragraph
                cellparagraph.Inlines.Add(New Run("Date of Length/Height Measure"))
                cellparagraph.Margin = New Thickness(0.0)
                cellparagraph.Padding = New Thickness(0.0)
                tablecell = New TableCell()
                tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                tablecell.BorderThickness = New Thickness(1.0)
                tablecell.Blocks.Add(cellparagraph)
                AnthroTableRow1.Cells.Add(tablecell)
                cellparagraph = New Paragraph
                cellparagraph.Inlines.Add(New Run("Length or Height"))
                cellparagraph.Margin = New Thickness(0.0)
                cellparagraph.Padding = New Thickness(0.0)
                tablecell = New TableCell()
                tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                tablecell.BorderThickness = New Thickness(1.0)
                tablecell.Blocks.Add(cellparagraph)
                AnthroTableRow1.Cells.Add(tablecell)
                cellparagraph = New Paragraph
                cellparagraph.Inlines.Add(New Run("%tile Length/Height for Age"))
                cellparagraph.Margin = New Thickness(0.0)
                cellparagraph.Padding = New Thickness(0.0)
                tablecell = New TableCell()
                tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                tablecell.BorderThickness = New Thickness(1.0)
                tablecell.Blocks.Add(cellparagraph)
                AnthroTableRow1.Cells.Add(tablecell)
                ' The flag stays True unless a pregnancy outcome lacks a positive birth length
                ' or a positive birth weight. Together with the PregnancyOutcomeID check after
                ' the contact loop, the birth row is added only when both values are positive.
                Dim IsChildOver2Years As Boolean = True
                ' The same outcome test as at the top of the child block decides whether the birth
                ' contact is rebuilt and the flag is evaluated. With no outcome, the flag stays
                ' True, but the outcome test after the loop still skips the birth row.
                If Not Child.Application.PregnancyOutcomeID Is Nothing AndAlso Not Child.Application.PregnancyOutcome Is Nothing Then
                    With Child.Application.PregnancyOutcome
                        ' The birth contact is rebuilt here so CCGH, ccg and BirthCCV are set
                        ' for the birth-date overwrite in the contact loop through the birth-row
                        ' append even when the birth-contact block at the top of the child
                        ' section did not run.
                        ccg = New ChildAnthropometricContact With {.ChildID = Child.Application.IndividualID, .WeightInGrams = If(.BirthWeightInGrams, 0D), .HeightInCentimeters = If(.BirthLengthInCentimeters, 0D), .MeasurementDate = m_Child.DateOfBirth, .ContactDate = .CreatedDate, .Id = -1, .IsLengthRecumbent = True}
                        CCGH = New ChildAnthropometricContactHistoryItem(ccg)
                        BirthCCV = New ChildAnthropometricContactHistoryItemVM(CCGH)
                    End With
                    ' Each test clears the flag on its own. Birth weight 3400 g with no recorded
                    ' length, or length 50 cm with weight 0, gives False, so neither the birth row
                    ' nor the link to the earliest contact is added.
                    If Not (Child.Application.PregnancyOutcome.BirthLengthInCentimeters.HasValue AndAlso Child.Application.PregnancyOutcome.BirthLengthInCentimeters > 0) Then IsChildOver2Years = False
                    If Not (Child.Application.PregnancyOutcome.BirthWeightInGrams.HasValue AndAlso Child.Application.PregnancyOutcome.BirthWeightInGrams > 0) Then IsChildOver2Years = False
                End If
                For Each contact As ChildAnthropometricContactHistoryItem In UpdatedContacts
                    ' Stored contacts measured on the date of birth take the birth weight, height
                    ' and contact date, so the birth-date row shows the outcome's values.
                    ' MeasurementDate.Date drops the time part before the comparison with
                    ' DateOfBirth.
                    If contact.Contact.MeasurementDate.Date = m_Child.DateOfBirth Then
                        ' When there is no pregnancy outcome, CCGH is Nothing and stored
                        ' birth-date contacts keep their own values.
                        If Not CCGH Is Nothing AndAlso Not CCGH.Contact Is Nothing Then
                            contact.Contact.WeightInGrams = CCGH.Contact.WeightInGrams
                            contact.Contact.HeightInCentimeters = CCGH.Contact.HeightInCentimeters
                            contact.Contact.ContactDate = CCGH.Contact.ContactDate
                        End If
                    End If
                    ' The view model is built after any overwrite, so it sees the birth values;
                    ' items keep the newest-first order of UpdatedContacts.
                    AnthroDataHistoryItems.Add(New ChildAnthropometricContactHistoryItemVM(contact))
                Next
                ' The birth row and the link to the earliest contact both need an outcome plus a
                ' positive birth length and weight.
                If Not Child.Application.PregnancyOutcomeID Is Nothing AndAlso Not Child.Application.PregnancyOutcome Is Nothing AndAlso IsChildOver2Years Then
                    If Not UpdatedContacts Is Nothing AndAlso UpdatedContacts.Count > 0 Then
                        ' Sorting newest first and taking Last yields the earliest contact by
                        ' CurrentAnthropometricContact.MeasurementDate, and its
                        ' PreviousChildAnthropometricContact becomes the birth contact. This
                        ' assignment happens after the view models above were created.
                        Dim MAxContact As ChildAnthropometricContactHistoryItem = UpdatedContacts.OrderByDescending(Function(Contact) Contact.CurrentAnthropometricContact.MeasurementDate).Last()
                        MAxContact.PreviousChildAnthropometricContact = ccg
                    End If
                    'add the first weight to the list only if it doesn't already exist in the history
                    Dim result As List(Of ChildAnthropometricContactHistoryItemVM) = AnthroDataHistoryItems.Where(Function(_contact) _contact.MeasurementDate = BirthCCV.MeasurementDate).ToList()
                    If Not result.Count > 0 Then
                        ' Appended last, the birth row sits at the bottom, after the oldest stored
                        ' contact.
                        AnthroDataHistoryItems.Add(BirthCCV)
                    End If
                End If
                If Not AnthroDataHistoryItems Is Nothing Then
                    ' Each item gets a row of date, length or height, and the length-for-age
                    ' percentile; the same items, in the same order, fill the weight table below.
                    For Each AnthroCV As ChildAnthropometricContactHistoryItemVM In AnthroDataHistoryItems
                        Table2.RowGroups(0).Rows.Add(New TableRow)
                        AnthroTableRow1 = Table2.RowGroups(0).Rows(rowCount)
                        cellparagraph = New Paragraph
                        ' ToShortDateString formats with the current culture's short date pattern,
                        ' so printed dates follow the machine's regional settings.
                        cellparagraph.Inlines.Add(New Run(AnthroCV.MeasurementDate.ToShortDateString))
                        cellparagraph.Margin = New Thickness(0.0)
                        cellparagraph.Padding = New Thickness(0.0)
                        tablecell = New TableCell()
                        tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                        tablecell.BorderThickness = New Thickness(1.0)
                        tablecell.Blocks.Add(cellparagraph)
                        AnthroTableRow1.Cells.Add(tablecell)
                        cellparagraph = New Paragraph
                        cellparagraph.Inlines.Add(New Run(AnthroCV.Height))
                        cellparagraph.Margin = New Thickness(0.0)
                        cellparagraph.Padding = New Thickness(0.0)
                        tablecell = New TableCell()
                        tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                        tablecell.BorderThickness = New Thickness(1.0)
                        tablecell.Blocks.Add(cellparagraph)
                        AnthroTableRow1.Cells.Add(tablecell)
                        cellparagraph = New Paragraph
                        cellparagraph.Inlines.Add(New Run(AnthroCV.LengthToAgePercentile.ToString))
                        cellparagraph.Margin = New Thickness(0.0)
                        cellparagraph.Padding = New Thickness(0.0)
                        tablecell = New TableCell()
                        tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                        tablecell.BorderThickness = New Thickness(1.0)
                        tablecell.Blocks.Add(cellparagraph)
                        AnthroTableRow1.Cells.Add(tablecell)
                        rowCount += 1
                    Next
                End If
                ' The variable is reused for the weight table. The length table stays in the
                ' document because it was added to m_FlowDoc right after it was created.
                Table2 = New Table()
                m_FlowDoc.Blocks.Add(Table2)
                Table2.FontSize = 12
                Table2.TextAlignment = TextAlignment.Left
                Table2.Padding = New Thickness(0.0)
                ' 0 To 8 makes nine columns for the eight cells of each weight row.
                ColumnCount = 8
                For i As Int32 = 0 To ColumnCount
                    Table2.Columns.Add(New TableColumn())
                Next

                Table2.RowGroups.Add(New TableRowGroup())
                Table2.RowGroups(0).Rows.Add(New TableRow())
                AnthroTableRow1 = Table2.RowGroups(0).Rows(0)
                cellparagraph = New Paragraph
                cellparagraph.Inlines.Add(New Run("Date of Weight Measure"))
                cellparagraph.Margin = New Thickness(0.0)
                cellparagraph.Padding = New Thickness(0.0)
                ' LineHeight 20 is set only on the date and weight-change cells, in the header and
                ' data rows alike; the other cells use the default line height.
                cellparagraph.LineHeight = 20.0
                tablecell = New TableCell()
                tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                tablecell.BorderThickness = New Thickness(1.0)
                tablecell.Blocks.Add(cellparagraph)
                AnthroTableRow1.Cells.Add(tablecell)
                cellparagraph = New Paragraph
                cellparagraph.Inlines.Add(New Run("Weight"))
                cellparagraph.Margin = New Thickness(0.0)
                cellparagraph.Padding = New Thickness(0.0)
                tablecell = New TableCell()
                tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                tablecell.BorderThickness = New Thickness(1.0)
                tablecell.Blocks.Add(cellparagraph)
                AnthroTableRow1.Cells.Add(tablecell)
                cellparagraph = New Paragraph
                cellparagraph.Inlines.Add(New Run("%tile for Age"))
                cellparagraph.Margin = New Thickness(0.0)
                cellparagraph.Padding = New Thickness(0.0)
                tablecell = New TableCell()
                tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                tablecell.BorderThickness = New Thickness(1.0)
                tablecell.Blocks.Add(cellparagraph)
                AnthroTableRow1.Cells.Add(tablecell)
                cellparagraph = New Paragraph
                cellparagraph.Inlines.Add(New Run("Weight Change"))
                cellparagraph.Margin = New Thickness(0.0)
                cellparagraph.Padding = New Thickness(0.0)
                cellparagraph.LineHeight = 20.0
                tablecell = New TableCell()
                tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                tablecell.BorderThickness = New Thickness(1.0)
                tablecell.Blocks.Add(cellparagraph)
                AnthroTableRow1.Cells.Add(tablecell)
                cellparagraph = New Paragraph
                cellparagraph.Inlines.Add(New Run("Expected Weight Gain"))
                cellparagraph.Margin = New Thickness(0.0)
                cellparagraph.Padding = New Thickness(0.0)
                tablecell = New TableCell()
                tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                tablecell.BorderThickness = New Thickness(1.0)
                tablecell.Blocks.Add(cellparagraph)
                AnthroTableRow1.Cells.Add(tablecell)
                cellparagraph = New Paragraph
                cellparagraph.Inlines.Add(New Run("Difference between Actual and Expected Gain"))
                cellparagraph.Margin = New Thickness(0.0)
                cellparagraph.Padding = New Thickness(0.0)
                tablecell = New TableCell()
                tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                tablecell.BorderThickness = New Thickness(1.0)
                tablecell.Blocks.Add(cellparagraph)
                AnthroTableRow1.Cells.Add(tablecell)
                cellparagraph = New Paragraph
                cellparagraph.Inlines.Add(New Run("%tile Weight/length for age"))
                cellparagraph.Margin = New Thickness(0.0)
                cellparagraph.Padding = New Thickness(0.0)
                tablecell = New TableCell()
                tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                tablecell.BorderThickness = New Thickness(1.0)
                tablecell.Blocks.Add(cellparagraph)
                AnthroTableRow1.Cells.Add(tablecell)
                cellparagraph = New Paragraph
                cellparagraph.Inlines.Add(New Run("% BMI for age"))
                cellparagraph.Margin = New Thickness(0.0)
                cellparagraph.Padding = New Thickness(0.0)
                tablecell = New TableCell()
                tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                tablecell.BorderThickness = New Thickness(1.0)
                tablecell.Blocks.Add(cellparagraph)
                AnthroTableRow1.Cells.Add(tablecell)
                ' Row 0 of the new table is its header, so data rows again start at index 1.
                rowCount = 1
                If Not AnthroDataHistoryItems Is Nothing Then
                    ' Rows repeat the length table's order: newest first, with any appended birth
                    ' row last.
                    For Each AnthroCV As ChildAnthropometricContactHistoryItemVM In AnthroDataHistoryItems
                        Table2.RowGroups(0).Rows.Add(New TableRow)
                        AnthroTableRow1 = Table2.RowGroups(0).Rows(rowCount)
                        cellparagraph = New Paragraph
                        cellparagraph.Inlines.Add(New Run(AnthroCV.MeasurementDate.ToShortDateString))
                        cellparagraph.Margin = New Thickness(0.0)
                        cellparagraph.Padding = New Thickness(0.0)
                        cellparagraph.LineHeight = 20.0
                        tablecell = New TableCell()
                        tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                        tablecell.BorderThickness = New Thickness(1.0)
                        tablecell.Blocks.Add(cellparagraph)
                        AnthroTableRow1.Cells.Add(tablecell)
                        cellparagraph = New Paragraph
                        cellparagraph.Inlines.Add(New Run(AnthroCV.Weight))
                        cellparagraph.Margin = New Thickness(0.0)
                        cellparagraph.Padding = New Thickness(0.0)
                        tablecell = New TableCell()
                        tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                        tablecell.BorderThickness = New Thickness(1.0)
                        tablecell.Blocks.Add(cellparagraph)
                        AnthroTableRow1.Cells.Add(tablecell)
                        cellparagraph = New Paragraph
                        ' The weight-for-age percentile goes into the Run without ToString, so it
                        ' converts to String implicitly, which compiles only with Option Strict
                        ' Off.
                        cellparagraph.Inlines.Add(New Run(AnthroCV.WeightToAgePercentile))
                        cellparagraph.Margin = New Thickness(0.0)
                        cellparagraph.Padding = New Thickness(0.0)
                        tablecell = New TableCell()
                        tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                        tablecell.BorderThickness = New Thickness(1.0)
                        tablecell.Blocks.Add(cellparagraph)
                        AnthroTableRow1.Cells.Add(tablecell)
                        cellparagraph = New Paragraph
                        cellparagraph.Inlines.Add(New Run(AnthroCV.TotalWeightGain))
                        cellparagraph.Margin = New Thickness(0.0)
                        cellparagraph.Padding = New Thickness(0.0)
                        cellparagraph.LineHeight = 20.0
                        tablecell = New TableCell()
                        tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                        tablecell.BorderThickness = New Thickness(1.0)
                        tablecell.Blocks.Add(cellparagraph)
                        AnthroTableRow1.Cells.Add(tablecell)
                        cellparagraph = New Paragraph
                        cellparagraph.Inlines.Add(New Run(AnthroCV.ExpectedWeightGain))
                        cellparagraph.Margin = New Thickness(0.0)
                        cellparagraph.Padding = New Thickness(0.0)
                        tablecell = New TableCell()
                        tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                        tablecell.BorderThickness = New Thickness(1.0)
                        tablecell.Blocks.Add(cellparagraph)
                        AnthroTableRow1.Cells.Add(tablecell)
                        cellparagraph = New Paragraph
                        cellparagraph.Inlines.Add(New Run(AnthroCV.DifferencweBetweenWeightGainAndExpected))
                        cellparagraph.Margin = New Thickness(0.0)
                        cellparagraph.Padding = New Thickness(0.0)
                        tablecell = New TableCell()
                        tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                        tablecell.BorderThickness = New Thickness(1.0)
                        tablecell.Blocks.Add(cellparagraph)
                        AnthroTableRow1.Cells.Add(tablecell)
                        cellparagraph = New Paragraph
                        cellparagraph.Inlines.Add(New Run(AnthroCV.WeightToLengthPercentile.ToString))
                        cellparagraph.Margin = New Thickness(0.0)
                        cellparagraph.Padding = New Thickness(0.0)
                        tablecell = New TableCell()
                        tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                        tablecell.BorderThickness = New Thickness(1.0)
                        tablecell.Blocks.Add(cellparagraph)
                        AnthroTableRow1.Cells.Add(tablecell)
                        cellparagraph = New Paragraph
                        cellparagraph.Inlines.Add(New Run(AnthroCV.BMIToAgePercentile.ToString))
                        cellparagraph.Margin = New Thickness(0.0)
                        cellparagraph.Padding = New Thickness(0.0)
                        tablecell = New TableCell()
                        tablecell.BorderBrush = System.Windows.Media.Brushes.Black
                        tablecell.BorderThickness = New Thickness(1.0)
                        tablecell.Blocks.Add(cellparagraph)
                        AnthroTableRow1.Cells.Add(tablecell)
                        rowCount += 1
                    Next
                    ' The parental BMI paragraph is built here but added to the document only when
                    ' a positive BMI is found, after the weight table.
                    Dim listcell As New Paragraph()
                    listcell.TextAlignment = TextAlignment.Left
                    listcell.FontSize = 12
                    Dim BMI As Decimal = 0.0
                    If Not Child Is Nothing Then
                        ' The history is read again without sorting, so LastOrDefault below picks
                        ' the last entry with a parent weight in the order
                        ' GetAnthropometricContactHistory returns, which need not be the latest
                        ' date.
                        Dim ContactHistory As List(Of ChildAnthropometricContactHistoryItem) = Child.GetAnthropometricContactHistory()
                        Dim LastBMI As ChildAnthropometricContactHistoryItem = ContactHistory.Where(Function(_anthro) _anthro.Contact.Parent1Weight IsNot Nothing).LastOrDefault()
                        If Not LastBMI Is Nothing Then
                            ' GetBMI receives the parent's height and weight together with the
                            ' class's IsMeasurementStandard setting.
                            BMI = AnthropometricContact.GetBMI(LastBMI.Contact.Parent1Height, LastBMI.Contact.Parent1Weight, IsMeasurementStandard)
                        End If
                    End If
                    ' A BMI of 0, the starting value, means no entry had a parent weight or GetBMI
                    ' returned 0, and in that case no line is added.
                    If BMI > 0 Then
                        ' The Decimal is concatenated with its default text, so a BMI of 24.5
                        ' prints "Parental BMI: 24.5".
                        listcell.Inlines.Add(New Run("Parental BMI: " & BMI))
                        m_FlowDoc.Blocks.Add(listcell)
                    End If
                End If
            Else
                ' With no stored contacts, the child's history is replaced by a single "(No Data)"
                ' list item after the summary table.
                Dim list As New List
                Dim listItem As New Paragraph(New Run("(No Data)"))
                listItem.FontSize = 12
                list.ListItems.Add(New ListItem(listItem))
                m_FlowDoc.Blocks.Add(list)
            End If
        End If
#End Region
    End Sub

#End Region
    ''' <summary>The data the member's part of the care plan prints (read on first use).</summary>
    Private m_CarePlanData As IndividualDetailedCarePlanData

    ''' <summary>
    ''' Builds IndividualDetailedCarePlanData from m_Individual on first read and returns the cached
    ''' instance afterwards. Later changes to m_Individual therefore do not rebuild it while
    ''' m_CarePlanData is set.
    ''' </summary>
    Private ReadOnly Property m_IndividualDetailedCarePlanData As IndividualDetailedCarePlanData
        Get
            If m_CarePlanData Is Nothing Then m_CarePlanData = New IndividualDetailedCarePlanData(m_Individual)
            Return m_CarePlanData
        End Get
    End Property

    ''' <summary>The Anthropometric heading opens the member's height and weight page.</summary>
    Private Sub EditAnthropometric(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Publishing the member as the current applicant comes first. The navigation below is
        ' published only if the navigation manager then has a current individual.
        EventAggregatorservice.EventService.GetEvent(Of Events.UpdateCurrentApplicantEvent).Publish(m_Individual)
        If ParticipantServicesNavigationManager.Current.CurrentIndividual IsNot Nothing Then
            ' CType from the string "LabView" to NavMgrNavigationPayload relies on a conversion
            ' operator that type defines; the resulting payload is what the navigation event
            ' carries.
            EventAggregatorservice.EventService.GetEvent(Of Events.ParticipantServicesNavigateAndForwardBackEvent).Publish(CType("LabView", Events.NavMgrNavigationPayload))
        End If
    End Sub


End Class
