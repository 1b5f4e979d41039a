' Appends the Clinical section of an individual's detailed care plan to the shared flow document
' m_FlowDoc, as headings, bullet lists and bordered tables in reading order. SetClinical branches
' once on whether Woman is set. A woman gets gravida/para, pregnancy history, medical conditions,
' smoking and drinking, and a breastfeeding part chosen by WIC category; otherwise the child gets
' birth conditions and, while under two, a breastfeeding table. Each block is added to m_FlowDoc
' as soon as it is created and filled afterwards, so sections appear in code order. The heading
' link calls OnHealthContact, and m_ClinicalSummary and Family are created or fetched on demand.
#Region " Imports "

Imports System.Collections.ObjectModel
Imports System.IO.Packaging
Imports System.Windows
Imports System.Windows.Resources
Imports System.Windows.Xps
Imports System.Windows.Xps.Packaging
Imports System.Windows.Xps.Serialization
Imports System.Windows.Documents
Imports System.Windows.Media

Imports Tormevo.Framework.ViewModels
Imports Tormevo.Model
Imports Tormevo.Model.Lookup

#End Region

Partial Public Class IndividualDetailedCarePlanVM
    Inherits ViewModelBase

#Region " SetClinical "

    ''' <summary>
    ''' Reads m_Individual, Woman, m_WomanPregnancy and Child and writes only into m_FlowDoc, so
    ''' those must be loaded and m_FlowDoc must exist before the call. Calling it twice appends a
    ''' second Clinical section rather than replacing the first. Missing data is usually shown as a
    ''' (No Data) bullet or cell instead of dropping the section; the conditions, smoking and
    ''' children tables are the exceptions, since they depend on a flag or filter.
    ''' </summary>
    Private Sub SetClinical()

        '########################################################################
        '###  First add the Clinical header link
        Dim _par As Paragraph = New Paragraph
        ' The heading is 14 points, two above the 12-point body blocks that follow. Its underline
        ' is set on the paragraph, so the link text inside it is underlined too.
        _par.FontSize = 14
        _par.TextAlignment = TextAlignment.Left
        _par.TextDecorations = TextDecorations.Underline
        Dim _hyper As New Hyperlink(New Run("Clinical"))
        _hyper.FontSize = 14
        _hyper.Foreground = Brushes.RoyalBlue
        ' Clicking the heading runs OnHealthContact, which republishes this individual and
        ' requests navigation to a health page.
        AddHandler _hyper.Click, AddressOf OnHealthContact
        _par.Inlines.Add(New Bold(_hyper))

        ' The heading is added before any branch runs, so it appears for women and children alike,
        ' even when every later section shows (No Data).
        m_FlowDoc.Blocks.Add(_par)

        '########################################################################
        '###  Now build the gravida/para line
        If Me.Woman Is Nothing = False Then
            ' VB reads Me.Woman Is Nothing = False as (Woman Is Nothing) = False, so this branch
            ' handles a woman and the final Else handles a child. _gravidpara starts as a detached
            ' row and is replaced by the table's own row only when a pregnancy exists.
            Dim _gravidpara As New TableRow
            ' Without a current pregnancy the gravida/para table is skipped and one (No Data)
            ' bullet takes its place; the pregnancy history below still runs.
            If m_WomanPregnancy Is Nothing = False Then
                'Big change - 9(-02-2013 ... add a table here, with a row group and a couple of header rows,
                Dim _tablegp As Table = New Table()
                ' The table is attached to the document before it has columns or rows. That order
                ' fixes its position among the blocks, and the filling that follows still shows in
                ' the document.
                m_FlowDoc.Blocks.Add(_tablegp)
                _tablegp.FontSize = 12
                _tablegp.Padding = New Thickness(0)
                _tablegp.TextAlignment = TextAlignment.Left

                ' Seven columns (0 To 6) are declared. The row uses four cells, or six for
                ' prenatal women with the EDD pair, so the remaining columns stay empty on the
                ' right.
                For _i As Integer = 0 To 6 Step 1
                    _tablegp.Columns.Add(New TableColumn())
                Next

                _tablegp.RowGroups.Add(New TableRowGroup())

                ' Row 0 is created inside the group and then read back by index, so _gravidpara
                ' now points at the row that is displayed.
                _tablegp.RowGroups(0).Rows.Add(New TableRow())
                _gravidpara = _tablegp.RowGroups(0).Rows(0)

                Dim _gravidastr As String = Nothing
                Dim _parastr As String = Nothing
                Dim _eddstr As String = Nothing

                ' If ToString yields an empty string, as a Nullable without a value does, the
                ' value cell reads (No Data) instead of being blank; a count of zero still prints
                ' 0.
                _gravidastr = m_WomanPregnancy.Gravida.ToString()
                If (_gravidastr.Length <= 0) Then
                    _gravidastr = "(No Data)"
                End If
                _parastr = m_WomanPregnancy.Para.ToString()
                If (_parastr.Length <= 0) Then
                    _parastr = "(No Data)"
                End If

                '# only do EDD for WIC category Prenatal
                If (Woman.WicCategory = Model.WicCategory.Prenatal) Then
                    ' EDD is looked up only for the Prenatal category. For other categories
                    ' _eddstr stays Nothing, and it is never displayed because its cells are added
                    ' under the same category test below.
                    If m_WomanPregnancy.LatestEDD Is Nothing = False Then
                        ' FormatDateTime with GeneralDate prints only the date when the time part
                        ' is midnight and adds the time otherwise; ToString on the result returns
                        ' the same text.
                        _eddstr = FormatDateTime(m_WomanPregnancy.LatestEDD.Value, DateFormat.GeneralDate).ToString()
                    Else
                        _eddstr = "(No Data)"
                    End If

                End If

                ' Labels are bold and values plain, giving pairs such as Gravida: 3 and Para: 2,
                ' followed for prenatal women by EDD: and the formatted date or (No Data).
                _gravidpara.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Gravida:")))))
                _gravidpara.Cells.Add(New TableCell(New Paragraph(New Run(_gravidastr))))
                _gravidpara.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Para:")))))
                _gravidpara.Cells.Add(New TableCell(New Paragraph(New Run(_parastr))))
                If (Woman.WicCategory = Model.WicCategory.Prenatal) Then
                    _gravidpara.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("EDD:")))))
                    _gravidpara.Cells.Add(New TableCell(New Paragraph(New Run(_eddstr))))
                End If
            Else
                ' This single bullet replaces the whole gravida/para table. The same 12-point (No
                ' Data) list recurs across the method wherever a section has nothing to show.
                Dim _nodatalist As New List
                Dim _nodatapar As New Paragraph(New Run("(No Data)")) _
                With {.FontSize = 12}
                _nodatalist.ListItems.Add(New ListItem(_nodatapar))
                m_FlowDoc.Blocks.Add(_nodatalist)
            End If

            '########################################################################
            '###  Then build the pregnancy history
            If m_Individual.IsChild = False Then
                ' For anyone not flagged as a child, the history is rebuilt on each call by
                ' wrapping every item from GetPregnancyHistory in a PregnancyHistoryItemView. The
                ' new collection replaces any earlier one on the clinical summary, which is
                ' created here on first access.
                m_ClinicalSummary.PreviousPregnancies = New ObservableCollection(Of PregnancyHistoryItemView)(m_Woman.GetPregnancyHistory.Select(Function(_Item) New PregnancyHistoryItemView(_Item)))

                ' _count is the index of the next table row to fill. It is set to 1 just below
                ' because row 0 holds the column headings.
                Dim _count As Integer = 0
                Dim _i As Integer = 0
                '# Output pregnancy history
                _count = 1
                '###########################################################
                Dim _pregHistoryPara As Paragraph = New Paragraph
                _pregHistoryPara.FontSize = 12
                _pregHistoryPara.TextAlignment = TextAlignment.Left
                _pregHistoryPara.TextDecorations = TextDecorations.Underline
                _pregHistoryPara.Inlines.Add(New Bold(New Run("Pregnancy History")))
                ' The Pregnancy History heading is added unconditionally, so an empty history
                ' shows the heading followed by a (No Data) bullet.
                m_FlowDoc.Blocks.Add(_pregHistoryPara)

                ' A null collection and an empty one both fall to the Else branch; only a
                ' non-empty history produces the bordered table.
                If (m_ClinicalSummary.PreviousPregnancies IsNot Nothing) AndAlso (m_ClinicalSummary.PreviousPregnancies.Count > 0) Then
                    Dim _celltmp As New TableCell
                    '###########################################################
                    Dim _preghist As Table = New Table()
                    m_FlowDoc.Blocks.Add(_preghist)
                    _preghist.FontSize = 12
                    _preghist.TextAlignment = TextAlignment.Left
                    _preghist.Padding = New Thickness(0)

                    ' Five columns are declared for four heading cells, so the last column stays
                    ' empty on every row.
                    For _i = 0 To 4 Step 1
                        _preghist.Columns.Add(New TableColumn())
                    Next

                    _preghist.RowGroups.Add(New TableRowGroup())

                    ' Rows 0 and 1 are created up front and row 0 takes the headings. Each loop
                    ' pass appends another row but fills Rows(_count), so the first item lands in
                    ' row 1, the second in row 2, and the row appended on the last pass has no
                    ' cells.
                    _preghist.RowGroups(0).Rows.Add(New TableRow())
                    Dim _prehistrow As New TableRow
                    _preghist.RowGroups(0).Rows.Add(New TableRow())
                    '# add header row
                    _prehistrow = _preghist.RowGroups(0).Rows(0)

                    'Header Labels
                    Dim _prehistheaderpara As Paragraph = New Paragraph
                    _prehistheaderpara.Inlines.Add(New Run("Date of Pregnancy Outcome"))
                    _prehistheaderpara.Margin = New Thickness(0)
                    _prehistheaderpara.Padding = New Thickness(0)
                    ' Every heading and data cell follows one recipe: a paragraph with zero margin
                    ' and padding inside a cell with a 1-unit black border, so adjacent borders
                    ' draw the grid. Only some of these paragraphs also fix LineHeight at 20.
                    _prehistheaderpara.LineHeight = 20

                    _celltmp = New TableCell
                    _celltmp.BorderBrush = Brushes.Black
                    _celltmp.BorderThickness = New Thickness(1)
                    _celltmp.Blocks.Add(_prehistheaderpara)
                    _prehistrow.Cells.Add(_celltmp)
                    _prehistheaderpara = New Paragraph
                    _prehistheaderpara.Inlines.Add(New Run("Birth Weight"))
                    _prehistheaderpara.Margin = New Thickness(0)
                    _prehistheaderpara.Padding = New Thickness(0)
                    _celltmp = New TableCell
                    _celltmp.BorderBrush = Brushes.Black
                    _celltmp.BorderThickness = New Thickness(1)
                    _celltmp.Blocks.Add(_prehistheaderpara)
                    _prehistrow.Cells.Add(_celltmp)
                    _prehistheaderpara = New Paragraph
                    _prehistheaderpara.Inlines.Add(New Run("Weeks Gestation"))
                    _prehistheaderpara.Margin = New Thickness(0)
                    _prehistheaderpara.Padding = New Thickness(0)
                    _celltmp = New TableCell
                    _celltmp.BorderBrush = Brushes.Black
                    _celltmp.BorderThickness = New Thickness(1)
                    _celltmp.Blocks.Add(_prehistheaderpara)
                    _prehistrow.Cells.Add(_celltmp)
                    _prehistheaderpara = New Paragraph
                    _prehistheaderpara.Inlines.Add(New Run("Outcome / Complications"))
                    _prehistheaderpara.Margin = New Thickness(0)
                    _prehistheaderpara.Padding = New Thickness(0)
                    _prehistheaderpara.LineHeight = 20

                    _celltmp = New TableCell
                    _celltmp.BorderBrush = Brushes.Black
                    _celltmp.BorderThickness = New Thickness(1)
                    _celltmp.Blocks.Add(_prehistheaderpara)
                    _prehistrow.Cells.Add(_celltmp)


                    ' Rows follow the order of PreviousPregnancies, which is the order
                    ' GetPregnancyHistory returned; nothing here sorts them.
                    For Each _pregitem As PregnancyHistoryItemView In m_ClinicalSummary.PreviousPregnancies
                        _preghist.RowGroups(0).Rows.Add(New TableRow())
                        _prehistrow = _preghist.RowGroups(0).Rows(_count)
                        '#First column Date
                        _prehistheaderpara = New Paragraph
                        ' DeliveryDate and BirthWeight go straight into the Run constructor, which
                        ' takes a string, and no formatting is applied here. WeeksGestation and
                        ' BirthResults are converted with ToString instead.
                        _prehistheaderpara.Inlines.Add(New Run(_pregitem.DeliveryDate))
                        _prehistheaderpara.Margin = New Thickness(0)
                        _prehistheaderpara.Padding = New Thickness(0)
                        _prehistheaderpara.LineHeight = 20

                        _celltmp = New TableCell
                        _celltmp.BorderBrush = Brushes.Black
                        _celltmp.BorderThickness = New Thickness(1)
                        _celltmp.Blocks.Add(_prehistheaderpara)
                        _prehistrow.Cells.Add(_celltmp)
                        '# second column birth weight
                        _prehistheaderpara = New Paragraph
                        _prehistheaderpara.Inlines.Add(New Run(_pregitem.BirthWeight))
                        _prehistheaderpara.Margin = New Thickness(0)
                        _prehistheaderpara.Padding = New Thickness(0)

                        _celltmp = New TableCell
                        _celltmp.BorderBrush = Brushes.Black
                        _celltmp.BorderThickness = New Thickness(1)
                        _celltmp.Blocks.Add(_prehistheaderpara)
                        _prehistrow.Cells.Add(_celltmp)


                        _prehistheaderpara = New Paragraph
                        _prehistheaderpara.Inlines.Add(New Run(_pregitem.WeeksGestation.ToString()))
                        _prehistheaderpara.Margin = New Thickness(0)
                        _prehistheaderpara.Padding = New Thickness(0)

                        _celltmp = New TableCell
                        _celltmp.BorderBrush = Brushes.Black
                        _celltmp.BorderThickness = New Thickness(1)
                        _celltmp.Blocks.Add(_prehistheaderpara)
                        _prehistrow.Cells.Add(_celltmp)

                        _prehistheaderpara = New Paragraph
                        ' The fourth column shows BirthResults.ToString(), so the outcome and
                        ' complications text is whatever that type's ToString produces.
                        _prehistheaderpara.Inlines.Add(New Run(_pregitem.BirthResults.ToString()))
                        _prehistheaderpara.Margin = New Thickness(0)
                        _prehistheaderpara.Padding = New Thickness(0)
                        _prehistheaderpara.LineHeight = 20

                        _celltmp = New TableCell
                        _celltmp.BorderBrush = Brushes.Black
                        _celltmp.BorderThickness = New Thickness(1)
                        _celltmp.Blocks.Add(_prehistheaderpara)
                        _prehistrow.Cells.Add(_celltmp)

                        ' _count advances only after all four cells are added, so the next item
                        ' fills the next row index.
                        _count += 1
                    Next

                Else
                    ' Reached for a null or empty history. A member flagged as a child skips both
                    ' the heading and this bullet.
                    Dim _nodatalist As New List
                    Dim _nodatapar As New Paragraph(New Run("(No Data)")) _
                    With {.FontSize = 12}
                    _nodatalist.ListItems.Add(New ListItem(_nodatapar))
                    m_FlowDoc.Blocks.Add(_nodatalist)
                End If
            End If

            '########################################################################
            '###  Then build the medical conditions
            If (Me.m_WomanPregnancy Is Nothing = False) Then
                ' Both condition lists are read from m_WomanPregnancy, so this table needs a
                ' current pregnancy. Without one no medical-conditions block is written at all,
                ' not even (No Data).
                Dim _modconditiontable As Table = New Table()
                m_FlowDoc.Blocks.Add(_modconditiontable)
                _modconditiontable.FontSize = 12
                _modconditiontable.TextAlignment = TextAlignment.Left
                _modconditiontable.Padding = New Thickness(0)

                ' Three columns hold two cells: general conditions on the left, pregnancy-induced
                ' conditions beside them, and one empty column.
                For _i As Integer = 0 To 2 Step 1
                    _modconditiontable.Columns.Add(New TableColumn())
                Next

                _modconditiontable.RowGroups.Add(New TableRowGroup())

                ' Rows 0 and 1 exist before the headings go in. The row appended after the
                ' headings is not the one filled; row 1 receives both lists.
                _modconditiontable.RowGroups(0).Rows.Add(New TableRow())
                Dim _rowtmp As New TableRow
                _modconditiontable.RowGroups(0).Rows.Add(New TableRow())
                '# add header row
                _rowtmp = _modconditiontable.RowGroups(0).Rows(0)

                Dim _medicalconditionpara As New Paragraph
                _medicalconditionpara.FontSize = 12
                _medicalconditionpara.TextAlignment = TextAlignment.Left
                _medicalconditionpara.TextDecorations = TextDecorations.Underline
                _medicalconditionpara.Inlines.Add(New Bold(New Run("Medical Conditions/ICD Codes:")))
                _rowtmp.Cells.Add(New TableCell(_medicalconditionpara))
                _medicalconditionpara = New Paragraph
                _medicalconditionpara.FontSize = 12
                _medicalconditionpara.TextAlignment = TextAlignment.Left
                _medicalconditionpara.TextDecorations = TextDecorations.Underline
                _medicalconditionpara.Inlines.Add(New Bold(New Run("Pregnancy Induced Medical Conditions/ICD Codes:")))
                _rowtmp.Cells.Add(New TableCell(_medicalconditionpara))

                _modconditiontable.RowGroups(0).Rows.Add(New TableRow())
                _rowtmp = _modconditiontable.RowGroups(0).Rows(1)


                ' The copy gives a Count to test and enumerates the source once. The same copy is
                ' then iterated to build the bullets.
                Dim _listOfMedicalHealthConditions As ObservableCollection(Of WomanMedicalHealthCondition) = New ObservableCollection(Of WomanMedicalHealthCondition)(m_WomanPregnancy.WomanMedicalHealthConditions)


                Dim _conditionslist As New List

                ' Each condition becomes one bullet showing HealthCondition.ToString(). An empty
                ' collection yields a single (No Data) bullet, so the cell is never blank.
                If (_listOfMedicalHealthConditions.Count > 0) Then
                    For Each _medicalhealthcondition As WomanMedicalHealthCondition In _listOfMedicalHealthConditions
                        Dim _medicalhealthconditionpara As Paragraph = New Paragraph(New Run(_medicalhealthcondition.HealthCondition.ToString()))
                        _conditionslist.ListItems.Add(New ListItem(_medicalhealthconditionpara))

                    Next
                Else
                    Dim _medicalhealthconditionpara As Paragraph = New Paragraph(New Run("(No Data)"))
                    _conditionslist.ListItems.Add(New ListItem(_medicalhealthconditionpara))
                End If


                ' The whole list sits in one cell, so all general conditions stack vertically in
                ' the left column of row 1.
                _rowtmp.Cells.Add(New TableCell(_conditionslist))

                ' A new List is needed for the second cell, because a block already placed in one
                ' cell cannot be placed in another.
                _conditionslist = New List

                Dim _listOfMedicalPregnancyInducedHealthConditions As ObservableCollection(Of WomanPregnancyInducedHealthCondition) = New ObservableCollection(Of WomanPregnancyInducedHealthCondition)(m_WomanPregnancy.WomanPregnancyInducedHealthConditions)
                If (_listOfMedicalPregnancyInducedHealthConditions.Count > 0) Then
                    For Each _medicalhealthcondition As WomanPregnancyInducedHealthCondition In _listOfMedicalPregnancyInducedHealthConditions
                        Dim _medicalhealthconditionpara As Paragraph = New Paragraph(New Run(_medicalhealthcondition.HealthCondition.ToString()))
                        _conditionslist.ListItems.Add(New ListItem(_medicalhealthconditionpara))
                    Next
                Else
                    Dim _medicalhealthconditionpara As Paragraph = New Paragraph(New Run("(No Data)"))
                    _conditionslist.ListItems.Add(New ListItem(_medicalhealthconditionpara))

                End If
                ' Mirrors the general conditions: one bullet per pregnancy-induced condition, or
                ' (No Data), in the second cell of row 1.
                _rowtmp.Cells.Add(New TableCell(_conditionslist))
            End If


            '########################################################################
            '###  Then build the smoking and drinking table
            Dim _addcigarette As Boolean = False
            ' The two flags decide which halves of the smoking and drinking table exist:
            ' cigarettes on the left, drinks on the right, or whichever half has data alone in the
            ' leftmost columns.
            Dim _adddrinks As Boolean = False
            ' Woman is tested again although the enclosing branch already requires it. Together
            ' with the pregnancy test, this means the table exists only when at least one of the
            ' five nullable counts has a value.
            If (Woman Is Nothing) = False Then
                If (Me.m_WomanPregnancy Is Nothing = False) Then
                    ' A postpartum cigarette count is enough to show the table and its cigarette
                    ' half. No postpartum drinks value is tested, so drinks appear only through
                    ' pre-pregnancy or last-trimester values.
                    If (m_WomanPregnancy.CigaretteLastTrimester.HasValue Or m_WomanPregnancy.CigarettePostpartum.HasValue Or
                        m_WomanPregnancy.CigarettePrePregnancy.HasValue Or m_WomanPregnancy.DrinksLastTrimester.HasValue Or
                        m_WomanPregnancy.DrinksPrePregnancy.HasValue) Then

                        If (m_WomanPregnancy.CigaretteLastTrimester.HasValue Or m_WomanPregnancy.CigarettePostpartum.HasValue Or
                            m_WomanPregnancy.CigarettePrePregnancy.HasValue) Then
                            _addcigarette = True
                        End If
                        If (m_WomanPregnancy.DrinksLastTrimester.HasValue Or
                            m_WomanPregnancy.DrinksPrePregnancy.HasValue) Then
                            _adddrinks = True
                        End If
                        Dim _pouchsection As Paragraph
                        _pouchsection = New Paragraph
                        Dim _cigarettetable As Table = New Table()
                        m_FlowDoc.Blocks.Add(_cigarettetable)
                        Dim _rowtmp As New TableRow

                        _cigarettetable.FontSize = 12
                        _cigarettetable.Padding = New Thickness(0)
                        _cigarettetable.TextAlignment = TextAlignment.Left

                        ' Twelve columns let each half hold a label spanning several columns plus
                        ' a value column. With both halves, the header cells span 5, 1 and 5
                        ' columns, and the data rows span 4, 1, 1, 4 and 1, which uses 11 of the
                        ' 12.
                        For _i As Integer = 0 To 11 Step 1
                            _cigarettetable.Columns.Add(New TableColumn())
                        Next

                        _cigarettetable.RowGroups.Add(New TableRowGroup())

                        _cigarettetable.RowGroups(0).Rows.Add(New TableRow())
                        _rowtmp = _cigarettetable.RowGroups(0).Rows(0)
                        Dim _tblcellhdr As Paragraph

                        ' Cigarette header: a title cell spanning five columns and a blank spacer
                        ' cell. These take indices 0 and 1, so a drinks title, if there is one,
                        ' lands at index 2.
                        If (_addcigarette) Then
                            _tblcellhdr = New Paragraph
                            _tblcellhdr.FontSize = 12
                            _tblcellhdr.TextAlignment = TextAlignment.Left
                            _tblcellhdr.TextDecorations = TextDecorations.Underline
                            _tblcellhdr.Inlines.Add(New Bold(New Run(StringTable.HealthInformation.InformationalMessages.SmokingTitle)))
                            _rowtmp.Cells.Add(New TableCell(_tblcellhdr))
                            _rowtmp.Cells(0).ColumnSpan = 5
                            _tblcellhdr = New Paragraph
                            _tblcellhdr.FontSize = 12
                            _tblcellhdr.TextAlignment = TextAlignment.Left
                            _tblcellhdr.TextDecorations = TextDecorations.Underline
                            ' An empty bold run gives the spacer cell the same styling as the
                            ' title but no visible text.
                            _tblcellhdr.Inlines.Add(New Bold(New Run("")))
                            _rowtmp.Cells.Add(New TableCell(_tblcellhdr))
                        End If
                        If (_adddrinks) Then
                            _tblcellhdr = New Paragraph
                            _tblcellhdr.FontSize = 12
                            _tblcellhdr.TextAlignment = TextAlignment.Left
                            _tblcellhdr.TextDecorations = TextDecorations.Underline
                            _tblcellhdr.Inlines.Add(New Bold(New Run("Alcoholic drinks per week")))
                            _rowtmp.Cells.Add(New TableCell(_tblcellhdr))
                            ' A count above 2 means the two cigarette header cells are already
                            ' present, so the drinks title is cell 2. Otherwise it is the only
                            ' cell, index 0, and takes the five-column span itself.
                            If (_rowtmp.Cells.Count > 2) Then
                                _rowtmp.Cells(2).ColumnSpan = 5
                            Else
                                _rowtmp.Cells(0).ColumnSpan = 5
                            End If


                            ' When drinks stand alone, six blank cells pad the row after the
                            ' five-column title. When there are no drinks, the Else adds the same
                            ' six blanks after the cigarette cells.
                            If (_rowtmp.Cells.Count > 2) = False Then
                                _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                                _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                                _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                                _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                                _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                                _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            End If
                        Else
                            _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))

                        End If

                        ' Row 1 holds the values for the three months before pregnancy and row 2
                        ' the last-trimester values. Row 3 is added only outside the Prenatal
                        ' category and holds the postpartum cigarette count.
                        _cigarettetable.RowGroups(0).Rows.Add(New TableRow())
                        _rowtmp = _cigarettetable.RowGroups(0).Rows(1)

                        If (_addcigarette) Then
                            ' In data rows a label spans four columns instead of five, followed by
                            ' a value cell and a blank cell. A cigarette half therefore takes
                            ' three cells covering six columns.
                            _rowtmp.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("3 Months Prior to Pregnancy:")))))
                            _rowtmp.Cells(0).ColumnSpan = 4
                            If (m_WomanPregnancy.CigarettePrePregnancy.HasValue) Then
                                ' A count that has a value prints through ToString, for example
                                ' 10; a missing one prints (No Data), so every label has a value
                                ' cell beside it.
                                _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(m_WomanPregnancy.CigarettePrePregnancy.ToString()))))
                            Else
                                _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run("(No Data)"))))
                            End If
                            _rowtmp.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("")))))
                        End If
                        If (_adddrinks) Then
                            _rowtmp.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("3 Months Prior to Pregnancy:")))))
                            ' With the cigarette half present, the row already has label, value
                            ' and blank, so the drinks label is cell 3; with drinks alone it is
                            ' cell 0. For example, cigarettes recorded only before pregnancy plus
                            ' drinks recorded only in the last trimester still give both halves on
                            ' both rows, with (No Data) in the empty slots.
                            If (_rowtmp.Cells.Count > 2) Then
                                _rowtmp.Cells(3).ColumnSpan = 4
                            Else
                                _rowtmp.Cells(0).ColumnSpan = 4
                            End If


                            If (m_WomanPregnancy.DrinksPrePregnancy.HasValue) Then
                                _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(m_WomanPregnancy.DrinksPrePregnancy.ToString()))))
                            Else
                                _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run("(No Data)"))))
                            End If
                            ' Drinks alone leave just two cells, label and value, so six blanks
                            ' are appended. With both halves present the row ends after the drinks
                            ' value.
                            If (_rowtmp.Cells.Count > 2) = False Then

                                _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                                _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                                _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                                _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                                _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                                _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            End If
                        Else
                            _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))

                        End If


                        _cigarettetable.RowGroups(0).Rows.Add(New TableRow())
                        ' The last-trimester row uses the same layout as the pre-pregnancy row:
                        ' the cigarette label at cell 0 spanning four columns, and the drinks
                        ' label at cell 3 or 0, also spanning four.
                        _rowtmp = _cigarettetable.RowGroups(0).Rows(2)
                        If (_addcigarette) Then
                            _rowtmp.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Last Trimester:")))))
                            _rowtmp.Cells(0).ColumnSpan = 4

                            If (m_WomanPregnancy.CigaretteLastTrimester.HasValue) Then
                                _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(m_WomanPregnancy.CigaretteLastTrimester.ToString()))))
                            Else
                                _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run("(No Data)"))))
                            End If

                            _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                        End If
                        If (_adddrinks) Then
                            _rowtmp.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Last Trimester:")))))
                            If (_rowtmp.Cells.Count > 2) Then
                                _rowtmp.Cells(3).ColumnSpan = 4
                            Else
                                _rowtmp.Cells(0).ColumnSpan = 4
                            End If

                            If (m_WomanPregnancy.DrinksLastTrimester.HasValue) Then
                                _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(m_WomanPregnancy.DrinksLastTrimester.ToString()))))
                            Else
                                _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run("(No Data)"))))
                            End If
                            If (_rowtmp.Cells.Count > 2) = False Then

                                _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                                _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                                _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                                _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                                _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                                _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            End If
                        Else
                            _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                        End If

                        If (_addcigarette) Then
                            ' The postpartum row is built only when the cigarette half exists and
                            ' the category is not Prenatal; it has no drinks counterpart.
                            If (Woman.WicCategory <> Model.WicCategory.Prenatal) Then
                                _cigarettetable.RowGroups(0).Rows.Add(New TableRow())
                                ' This row is new and holds only the label when the count is
                                ' tested. The test therefore always takes the Else branch, and the
                                ' label at index 0 spans four columns.
                                _rowtmp = _cigarettetable.RowGroups(0).Rows(3)
                                _rowtmp.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Postpartum:")))))
                                If (_rowtmp.Cells.Count > 2) Then
                                    _rowtmp.Cells(2).ColumnSpan = 4
                                Else
                                    _rowtmp.Cells(0).ColumnSpan = 4
                                End If

                                ' A missing postpartum count shows (No Data). The row holds just
                                ' the label and value, with no padding cells after them.
                                If (m_WomanPregnancy.CigarettePostpartum.HasValue) Then
                                    _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run(m_WomanPregnancy.CigarettePostpartum.ToString()))))
                                Else
                                    _rowtmp.Cells.Add(New TableCell(New Paragraph(New Run("(No Data)"))))
                                End If
                            End If
                        End If
                    End If
                End If
            End If


            '########################################################################
            '#### Breastfeed
            If (Woman.WicCategory = Model.WicCategory.Breastfeeding) Then

                ' Women in the Breastfeeding category get a three-item summary taken from a single
                ' contact. Woman is known to be set here because this code sits inside the woman
                ' branch.
                Dim _breastfeedingframe As New Paragraph
                _breastfeedingframe.FontSize = 12
                _breastfeedingframe.TextAlignment = TextAlignment.Left
                _breastfeedingframe.TextDecorations = TextDecorations.Underline
                _breastfeedingframe.Inlines.Add(New Bold(New Run("Breastfeeding History")))
                m_FlowDoc.Blocks.Add(_breastfeedingframe)

                ' The history view model is built for this individual with False as the second
                ' argument, as in the postpartum section; the child branch passes True.
                Dim _breastFeedingVM As BreastFeedingContactHistoryVM = New BreastFeedingContactHistoryVM(m_Individual, False)

                Dim _everBreadFeed As String
                Dim _stoppedReason As String
                Dim _stoppedAGE As String

                '# use the last breastfeeding contact
                If (_breastFeedingVM.BreastFeedingContacts.Count > 0) Then
                    ' All three values come from the last contact in the collection's order, so
                    ' that position decides what is shown. EverBreastfed becomes Yes or No, and a
                    ' missing reason or age lookup becomes (No Data).
                    _everBreadFeed = If((_breastFeedingVM.BreastFeedingContacts.Last().EverBreastfed), "Yes", "No")
                    '# Assign Reason and Age
                    _stoppedReason = If((_breastFeedingVM.BreastFeedingContacts.Last().StoppedReason Is Nothing), "(No Data)", _breastFeedingVM.BreastFeedingContacts.Last().StoppedReason.Name)
                    _stoppedAGE = If((_breastFeedingVM.BreastFeedingContacts.Last().BreastFeedingStoppedAge Is Nothing), "(No Data)", _breastFeedingVM.BreastFeedingContacts.Last().BreastFeedingStoppedAge.Name)
                Else
                    ' With no contacts all three values read (No Data), so the list always has
                    ' three bullets.
                    _everBreadFeed = "(No Data)"
                    _stoppedReason = "(No Data)"
                    _stoppedAGE = "(No Data)"
                End If

                Dim _bflistofAttributes As New List
                ' Each bullet joins a fixed question with its value, for example Ever Breastfed?
                ' Yes.
                Dim _bfheaderpara As New Paragraph(New Run("Ever Breastfed? " + _everBreadFeed)) _
               With {.FontSize = 12}
                _bflistofAttributes.ListItems.Add(New ListItem(_bfheaderpara))
                Dim _bfheaderpara1 As New Paragraph(New Run("Reason Breastfeeding Stopped? " + _stoppedReason)) _
                With {.FontSize = 12}
                _bflistofAttributes.ListItems.Add(New ListItem(_bfheaderpara1))

                Dim _bfheaderpara2 As New Paragraph(New Run("Infant Age Stopped? " + _stoppedAGE)) _
                With {.FontSize = 12}
                _bflistofAttributes.ListItems.Add(New ListItem(_bfheaderpara2))
                m_FlowDoc.Blocks.Add(_bflistofAttributes)
            End If

            '########################################################################
            '## Postpartum: breastfeeding of the children

            If (Woman.WicCategory = Model.WicCategory.Postpartum) Then

                ' Postpartum women get a multiples line, then a table of children under two whose
                ' latest contact shows breastfeeding has stopped, then complication lists from
                ' contacts that record ongoing breastfeeding.
                Dim _breastFeedingVM As BreastFeedingContactHistoryVM = New BreastFeedingContactHistoryVM(m_Individual, False)
                Dim _bfChildrenUnder2 As List(Of BreastFeedingContact) = New List(Of BreastFeedingContact)
                Dim _breastFeedMultiples As String = "No"
                Dim _certificationHisroty As CertificationHistoryItem = New CertificationHistoryItem
                ' A certification history entry is loaded only for someone certified before but
                ' not now, and the first entry returned by GetCertificationHistory is taken.
                If (Me.m_Individual.IsEverCertified = True AndAlso Me.m_Individual.IsCertified = False) Then
                    _certificationHisroty = Certification.GetCertificationHistory(Me.m_Individual.ID).First()
                End If

                '# take the latest contact for each child
                Dim lastBreastfeeding = From _BPC In _breastFeedingVM.BreastFeedingContacts
                                        Group By _BPC.ChildID Into Group
                                        Select Group.OrderByDescending(Function(x) x.ContactDate).First()
                ' Keeps only the children whose latest contact shows breastfeeding stopped and
                ' whose stopped-age lookup has an Id below 3. Contacts with no stopped age
                ' recorded are left out.
                Dim _bfClientList As List(Of BreastFeedingContact) = lastBreastfeeding.Where(Function(_c) _c.IsBreastfeeding = False AndAlso _c.BreastFeedingStoppedAge IsNot Nothing AndAlso _c.BreastFeedingStoppedAge.Id < 3).ToList
                Dim _listofChidren As IEnumerable(Of Integer)

                ' Multiples and ages are checked only if some child passed the filter. The
                ' grouping before the filter keeps one contact per ChildID: the first in
                ' descending ContactDate order, which is the newest.
                If (_bfClientList.Any()) Then
                    _listofChidren = PregnancyOutcome.GetChildIDsOfMultiples(Me.m_Individual.ID)
                    Dim _childAge As Age
                    Dim _selectedIndividual As Individual
                    ' Breastfeeding Multiples? becomes Yes if any filtered contact is flagged as
                    ' multiples. It stays No when none is flagged or when no child passed the
                    ' filter.
                    If (_bfClientList.Where(Function(b) b.IsBreastfeedingMultiples = True).Any()) Then
                        _breastFeedMultiples = "Yes"
                    End If
                    For Each _bfClient In _bfClientList
                        ' The child is looked up by ID in the family's individuals. The result
                        ' is dereferenced only when a match is found.
                        _selectedIndividual = Family.AllIndividuals.Where(Function(i) i.ID = _bfClient.ChildID).FirstOrDefault
                        If _selectedIndividual IsNot Nothing Then
                            ' Age runs from the date of birth to yesterday's date rather than
                            ' today, and only results below 24 months are kept.
                            _childAge = New Age(_selectedIndividual.DateOfBirth, TormevoDate.Today.Date.AddDays(-1))
                            If (_childAge.AgeInMonths < 24) Then
                                _bfChildrenUnder2.Add(_bfClient)
                            End If
                        End If
                    Next


                End If

                ' The multiples line is written for every postpartum woman, No by default, and it
                ' appears before the children table.
                Dim _breastfeedingframe As New Paragraph
                _breastfeedingframe.FontSize = 12
                _breastfeedingframe.TextAlignment = TextAlignment.Left

                _breastfeedingframe.Inlines.Add(New Bold(New Run("Breastfeeding Multiples? " + _breastFeedMultiples)))
                m_FlowDoc.Blocks.Add(_breastfeedingframe)

                ' _listHeader is an empty list added to the document at most once, just before the
                ' first complications block. _childindex starts at 1 because row 0 holds the
                ' headings.
                Dim _listHeader As List = New List()
                Dim _childindex As Integer = 1

                ' The children table exists only if at least one child passed both the
                ' stopped-breastfeeding filter and the under-two check.
                If _bfChildrenUnder2.Any Then
                    Dim _rowtmp As TableRow = New TableRow()
                    Dim _cellInfo As New TableCell
                    Dim _table As Table = New Table()
                    m_FlowDoc.Blocks.Add(_table)

                    _table.FontSize = 12
                    _table.TextAlignment = TextAlignment.Left
                    _table.Padding = New Thickness(0)

                    ' Eleven columns are declared. Nine heading cells, with Breastfeeding Stopped
                    ' Age spanning two, cover ten of them.
                    For _i As Integer = 0 To 10 Step 1
                        _table.Columns.Add(New TableColumn())
                    Next

                    _table.RowGroups.Add(New TableRowGroup())

                    ' Rows 0 and 1 are created before the headings. Each child then appends a row
                    ' and fills Rows(_childindex), the same pattern as the pregnancy history
                    ' table.
                    _table.RowGroups(0).Rows.Add(New TableRow())

                    _rowtmp = New TableRow()
                    _table.RowGroups(0).Rows.Add(New TableRow())
                    _rowtmp = _table.RowGroups(0).Rows(0)

                    Dim _headerTable As New Paragraph
                    _headerTable.Inlines.Add(New Run("Child"))
                    _headerTable.Margin = New Thickness(0)
                    _headerTable.Padding = New Thickness(0)
                    _headerTable.LineHeight = 20

                    _cellInfo = New TableCell
                    _cellInfo.BorderBrush = Brushes.Black
                    _cellInfo.BorderThickness = New Thickness(1)
                    _cellInfo.Blocks.Add(_headerTable)
                    _rowtmp.Cells.Add(_cellInfo)

                    _headerTable = New Paragraph
                    _headerTable.Inlines.Add(New Run("Date"))
                    _headerTable.Margin = New Thickness(0)
                    _headerTable.Padding = New Thickness(0)
                    _headerTable.LineHeight = 20

                    _cellInfo = New TableCell
                    _cellInfo.BorderBrush = Brushes.Black
                    _cellInfo.BorderThickness = New Thickness(1)
                    _cellInfo.Blocks.Add(_headerTable)
                    _rowtmp.Cells.Add(_cellInfo)

                    _headerTable = New Paragraph
                    _headerTable.Inlines.Add(New Run("Currently Breast Fed?"))
                    _headerTable.Margin = New Thickness(0)
                    _headerTable.Padding = New Thickness(0)
                    _cellInfo = New TableCell
                    _cellInfo.BorderBrush = Brushes.Black
                    _cellInfo.BorderThickness = New Thickness(1)
                    _cellInfo.Blocks.Add(_headerTable)
                    _rowtmp.Cells.Add(_cellInfo)


                    _headerTable = New Paragraph
                    _headerTable.Inlines.Add(New Run("Formula Fed?"))
                    _headerTable.Margin = New Thickness(0)
                    _headerTable.Padding = New Thickness(0)

                    _cellInfo = New TableCell
                    _cellInfo.BorderBrush = Brushes.Black
                    _cellInfo.BorderThickness = New Thickness(1)
                    _cellInfo.Blocks.Add(_headerTable)
                    _rowtmp.Cells.Add(_cellInfo)


                    _headerTable = New Paragraph
                    _headerTable.Inlines.Add(New Run("Formula Amount"))
                    _headerTable.Margin = New Thickness(0)
                    _headerTable.Padding = New Thickness(0)
                    _headerTable.LineHeight = 20

                    _cellInfo = New TableCell
                    _cellInfo.BorderBrush = Brushes.Black
                    _cellInfo.BorderThickness = New Thickness(1)
                    _cellInfo.Blocks.Add(_headerTable)
                    _rowtmp.Cells.Add(_cellInfo)

                    _headerTable = New Paragraph
                    _headerTable.Inlines.Add(New Run("Age Supplement was given"))
                    _headerTable.Margin = New Thickness(0)
                    _headerTable.Padding = New Thickness(0)
                    _headerTable.LineHeight = 20

                    _cellInfo = New TableCell
                    _cellInfo.BorderBrush = Brushes.Black
                    _cellInfo.BorderThickness = New Thickness(1)
                    _cellInfo.Blocks.Add(_headerTable)
                    _rowtmp.Cells.Add(_cellInfo)

                    _headerTable = New Paragraph
                    _headerTable.Inlines.Add(New Run("Frequency"))
                    _headerTable.Margin = New Thickness(0)
                    _headerTable.Padding = New Thickness(0)
                    _headerTable.LineHeight = 20

                    _cellInfo = New TableCell
                    _cellInfo.BorderBrush = Brushes.Black
                    _cellInfo.BorderThickness = New Thickness(1)
                    _cellInfo.Blocks.Add(_headerTable)
                    _rowtmp.Cells.Add(_cellInfo)

                    _headerTable = New Paragraph
                    _headerTable.Inlines.Add(New Run("Breastfeeding Stopped Age"))
                    _headerTable.Margin = New Thickness(0)
                    _headerTable.Padding = New Thickness(0)
                    _headerTable.LineHeight = 20

                    _cellInfo = New TableCell
                    _cellInfo.BorderBrush = Brushes.Black
                    _cellInfo.BorderThickness = New Thickness(1)
                    _cellInfo.Blocks.Add(_headerTable)
                    _rowtmp.Cells.Add(_cellInfo)

                    ' Counting from Child at 0, cell 7 is Breastfeeding Stopped Age. It spans two
                    ' columns, and data rows set the same span on their eighth cell so the columns
                    ' line up.
                    _rowtmp.Cells(7).ColumnSpan = 2

                    _headerTable = New Paragraph
                    _headerTable.Inlines.Add(New Run("Stopped Reason"))
                    _headerTable.Margin = New Thickness(0)
                    _headerTable.Padding = New Thickness(0)
                    _headerTable.LineHeight = 20
                    _cellInfo = New TableCell
                    _cellInfo.BorderBrush = Brushes.Black
                    _cellInfo.BorderThickness = New Thickness(1)
                    _cellInfo.Blocks.Add(_headerTable)
                    _rowtmp.Cells.Add(_cellInfo)

                    For Each _bfclient In _bfChildrenUnder2
                        ' Contacts without a positive ChildID are skipped. Because _childindex is
                        ' not advanced for them, the filled rows stay contiguous.
                        If (_bfclient.ChildID IsNot Nothing) AndAlso (_bfclient.ChildID > 0) Then
                            Dim _selectedIndividual As Individual = Family.AllIndividuals.Where(Function(i) i.ID = _bfclient.ChildID).FirstOrDefault
                            Dim _childage As Age = New Age(_selectedIndividual.DateOfBirth, TormevoDate.Today.Date.AddDays(-1))
                            ' The under-two test is repeated per row with the same yesterday-based
                            ' age, so each listed child meets it when the row is built.
                            If (_childage.AgeInMonths < 24) Then
                                _table.RowGroups(0).Rows.Add(New TableRow())
                                _rowtmp = _table.RowGroups(0).Rows(_childindex)
                                _headerTable = New Paragraph
                                ' The first column shows the child's first name from the family
                                ' record, not an identifier from the contact.
                                _headerTable.Inlines.Add(New Run(_selectedIndividual.FirstName))
                                _headerTable.Margin = New Thickness(0)
                                _headerTable.Padding = New Thickness(0)
                                _headerTable.LineHeight = 20
                                _cellInfo = New TableCell
                                _cellInfo.BorderBrush = Brushes.Black
                                _cellInfo.BorderThickness = New Thickness(1)
                                _cellInfo.Blocks.Add(_headerTable)
                                _rowtmp.Cells.Add(_cellInfo)
                                _headerTable = New Paragraph
                                ' A missing collection date prints (No Data). A present one uses
                                ' ToShortDateString, which follows the current culture's short
                                ' date pattern.
                                Dim _datacollected As String = If(_bfclient.DataCollectionDate Is Nothing, "(No Data)", _bfclient.DataCollectionDate.Value.ToShortDateString())
                                _headerTable.Inlines.Add(New Run(_datacollected))
                                _headerTable.Margin = New Thickness(0)
                                _headerTable.Padding = New Thickness(0)
                                _headerTable.LineHeight = 20
                                _cellInfo = New TableCell
                                _cellInfo.BorderBrush = Brushes.Black
                                _cellInfo.BorderThickness = New Thickness(1)
                                _cellInfo.Blocks.Add(_headerTable)
                                _rowtmp.Cells.Add(_cellInfo)
                                '# Add CellInfo for breastfeed yes or no in the table
                                _headerTable = New Paragraph
                                Dim _datacollected1 As String
                                ' Currently Breast Fed? mirrors IsBreastfeeding. The filter kept
                                ' only contacts with IsBreastfeeding False, so this cell reads No
                                ' for every child in this table.
                                If (_bfclient.IsBreastfeeding) Then
                                    _datacollected1 = "Yes"
                                Else
                                    _datacollected1 = "No"
                                End If
                                _headerTable.Inlines.Add(New Run(_datacollected1))
                                _headerTable.Margin = New Thickness(0)
                                _headerTable.Padding = New Thickness(0)
                                _cellInfo = New TableCell
                                _cellInfo.BorderBrush = Brushes.Black
                                _cellInfo.BorderThickness = New Thickness(1)
                                _cellInfo.Blocks.Add(_headerTable)
                                _rowtmp.Cells.Add(_cellInfo)
                                '# Add CellInfo for FormulaFed yes or no in the table
                                _headerTable = New Paragraph
                                Dim _datacollected2 As String

                                ' Formula Fed? is Yes only when IsGivingFormula equals True; any
                                ' other value gives No.
                                If (_bfclient.IsGivingFormula = True) Then
                                    _datacollected2 = "Yes"
                                Else
                                    _datacollected2 = "No"
                                End If
                                _headerTable.Inlines.Add(New Run(_datacollected2))
                                _headerTable.Margin = New Thickness(0)
                                _headerTable.Padding = New Thickness(0)
                                _cellInfo = New TableCell
                                _cellInfo.BorderBrush = Brushes.Black
                                _cellInfo.BorderThickness = New Thickness(1)
                                _cellInfo.Blocks.Add(_headerTable)
                                _rowtmp.Cells.Add(_cellInfo)

                                _headerTable = New Paragraph
                                ' An empty formula amount and each missing lookup in the following
                                ' cells become a single space, while a missing date shows (No
                                ' Data). These cells therefore look blank instead of flagged.
                                Dim _formulaamount As String = If(_bfclient.FormulaAmountDisplay.Length > 0, _bfclient.FormulaAmountDisplay, " ")
                                _headerTable.Inlines.Add(New Run(_formulaamount))
                                _headerTable.Margin = New Thickness(0)
                                _headerTable.Padding = New Thickness(0)
                                _headerTable.LineHeight = 20

                                _cellInfo = New TableCell
                                _cellInfo.BorderBrush = Brushes.Black
                                _cellInfo.BorderThickness = New Thickness(1)
                                _cellInfo.Blocks.Add(_headerTable)
                                _rowtmp.Cells.Add(_cellInfo)

                                _headerTable = New Paragraph
                                ' SupplementGivenAge, Frequency, BreastFeedingStoppedAge and
                                ' StoppedReason are each shown by their Name property.
                                Dim _childage1 As String = If(_bfclient.SupplementGivenAge Is Nothing, " ", _bfclient.SupplementGivenAge.Name)
                                _headerTable.Inlines.Add(New Run(_childage1))
                                _headerTable.Margin = New Thickness(0)
                                _headerTable.Padding = New Thickness(0)
                                _headerTable.LineHeight = 20
                                _cellInfo = New TableCell
                                _cellInfo.BorderBrush = Brushes.Black
                                _cellInfo.BorderThickness = New Thickness(1)
                                _cellInfo.Blocks.Add(_headerTable)
                                _rowtmp.Cells.Add(_cellInfo)


                                _headerTable = New Paragraph
                                Dim _frequency As String = If(_bfclient.Frequency Is Nothing, " ", _bfclient.Frequency.Name)
                                _headerTable.Inlines.Add(New Run(_frequency))
                                _headerTable.Margin = New Thickness(0)
                                _headerTable.Padding = New Thickness(0)
                                _headerTable.LineHeight = 20
                                _cellInfo = New TableCell
                                _cellInfo.BorderBrush = Brushes.Black
                                _cellInfo.BorderThickness = New Thickness(1)
                                _cellInfo.Blocks.Add(_headerTable)
                                _rowtmp.Cells.Add(_cellInfo)


                                _headerTable = New Paragraph
                                ' The filter required BreastFeedingStoppedAge to be set, so every
                                ' child in this table shows a stopped-age name and never the space
                                ' fallback.
                                Dim _bfStoppedage As String = If(_bfclient.BreastFeedingStoppedAge Is Nothing, " ", _bfclient.BreastFeedingStoppedAge.Name)
                                _headerTable.Inlines.Add(New Run(_bfStoppedage))
                                _headerTable.Margin = New Thickness(0)
                                _headerTable.Padding = New Thickness(0)
                                _headerTable.LineHeight = 20
                                _cellInfo = New TableCell
                                _cellInfo.BorderBrush = Brushes.Black
                                _cellInfo.BorderThickness = New Thickness(1)
                                _cellInfo.Blocks.Add(_headerTable)
                                _rowtmp.Cells.Add(_cellInfo)

                                ' This matches the two-column span on heading cell 7 and keeps
                                ' Stopped Reason in the last column.
                                _rowtmp.Cells(7).ColumnSpan = 2

                                _headerTable = New Paragraph
                                Dim _stopAge As String = If(_bfclient.StoppedReason Is Nothing, " ", _bfclient.StoppedReason.Name)
                                _headerTable.Inlines.Add(New Run(_stopAge))
                                _headerTable.Margin = New Thickness(0)
                                _headerTable.Padding = New Thickness(0)
                                _headerTable.LineHeight = 20
                                _cellInfo = New TableCell
                                _cellInfo.BorderBrush = Brushes.Black
                                _cellInfo.BorderThickness = New Thickness(1)
                                _cellInfo.Blocks.Add(_headerTable)
                                _rowtmp.Cells.Add(_cellInfo)
                                ' The row index advances only after a row is filled, so a skipped
                                ' contact leaves no gap.
                                _childindex = _childindex + 1
                            End If
                        End If
                    Next

                End If
                ' This step is separate from the table. Every contact in the woman's history with
                ' IsBreastfeeding True, not only the newest per child, is scanned for
                ' complications, in the collection's order.
                Dim bfWomanContactsForBreastfeeding As List(Of BreastFeedingContact) = _breastFeedingVM.BreastFeedingContacts.Where(Function(_c) _c.IsBreastfeeding = True).ToList
                Dim _breastfeedingPara As Paragraph
                For Each _bfContact In bfWomanContactsForBreastfeeding

                    ' Parent stays Nothing only until the list's first insertion, so the empty
                    ' list is added once. Adding a block that already has a parent raises an
                    ' exception in WPF.
                    If _listHeader.Parent Is Nothing Then
                        m_FlowDoc.Blocks.Add(_listHeader)
                    End If

                    '###############################################################
                    '# Add COMPLICATIONS ###########################################
                    If (_bfContact.BreastFeedingContactComplications IsNot Nothing) AndAlso (_bfContact.BreastFeedingContactComplications.Count > 0) Then

                        ' Each contact with at least one complication gets its own underlined
                        ' Complications heading and bullet list of complication names, so two such
                        ' contacts produce two headings.
                        Dim _breastFeedingComplications As Paragraph
                        _breastFeedingComplications = New Paragraph
                        _breastFeedingComplications.FontSize = 12
                        _breastFeedingComplications.TextAlignment = TextAlignment.Left
                        _breastFeedingComplications.TextDecorations = TextDecorations.Underline
                        ' TextIndent of 10 shifts only the first line of the heading, setting it
                        ' off from the section headings above.
                        _breastFeedingComplications.TextIndent = 10
                        _breastFeedingComplications.Margin = New Thickness(0)
                        _breastFeedingComplications.Padding = New Thickness(0)
                        _breastFeedingComplications.Inlines.Add(New Bold(New Run("Complications")))
                        m_FlowDoc.Blocks.Add(_breastFeedingComplications)
                        Dim _list As New List
                        _list.Padding = New Thickness(0)
                        _list.Margin = New Thickness(0)

                        For Each complication In _bfContact.BreastFeedingContactComplications
                            ' Each bullet shows complication.Complication.Name. The list has zero
                            ' padding and margin so it sits directly under its heading.
                            _breastfeedingPara = New Paragraph(New Run(complication.Complication.Name))
                            _breastfeedingPara.FontSize = 12
                            _list.ListItems.Add(New ListItem(_breastfeedingPara))
                        Next
                        m_FlowDoc.Blocks.Add(_list)
                    End If
                Next
            End If
        Else
            '########################################################################
            '###  Child: medical conditions from the pregnancy outcome
            If Child.PregnancyOutcome Is Nothing = False Then
                ' Child branch, reached when Woman is not set. Birth conditions come from
                ' Child.PregnancyOutcome, and without an outcome a single (No Data) bullet is
                ' written.
                Dim _childrowtmp As New TableRow
                Dim _childconditions As List(Of ChildMedicalHealthCondition) = Child.PregnancyOutcome.ChildMedicalHealthConditions
                ' A null or empty condition list also yields a (No Data) bullet rather than an
                ' empty table.
                If (_childconditions IsNot Nothing) AndAlso (_childconditions.Count > 0) Then
                    Dim _childconditiontable As Table = New Table()
                    m_FlowDoc.Blocks.Add(_childconditiontable)
                    _childconditiontable.FontSize = 12
                    _childconditiontable.TextAlignment = TextAlignment.Left
                    _childconditiontable.Padding = New Thickness(0)

                    ' Three columns but only one cell per row: the heading in row 0 and the bullet
                    ' list in row 1.
                    For _i As Integer = 0 To 2 Step 1
                        _childconditiontable.Columns.Add(New TableColumn())
                    Next

                    _childconditiontable.RowGroups.Add(New TableRowGroup())

                    _childconditiontable.RowGroups(0).Rows.Add(New TableRow())
                    _childrowtmp = New TableRow
                    _childconditiontable.RowGroups(0).Rows.Add(New TableRow())
                    '# add header row
                    _childrowtmp = _childconditiontable.RowGroups(0).Rows(0)

                    Dim _childconditionpara As New Paragraph
                    _childconditionpara.FontSize = 12
                    _childconditionpara.TextAlignment = TextAlignment.Left
                    _childconditionpara.TextDecorations = TextDecorations.Underline
                    _childconditionpara.Inlines.Add(New Bold(New Run("Medical Conditions/ICD Codes:")))
                    _childrowtmp.Cells.Add(New TableCell(_childconditionpara))

                    _childconditiontable.RowGroups(0).Rows.Add(New TableRow())
                    _childrowtmp = _childconditiontable.RowGroups(0).Rows(1)

                    Dim _childconditionslist As New List
                    ' One bullet per child condition, showing HealthCondition.ToString(), in the
                    ' order stored on the outcome.
                    For Each _childcondition As ChildMedicalHealthCondition In _childconditions
                        Dim _childconditionitem As Paragraph = New Paragraph(New Run(_childcondition.HealthCondition.ToString()))
                        _childconditionslist.ListItems.Add(New ListItem(_childconditionitem))
                    Next
                    _childrowtmp.Cells.Add(New TableCell(_childconditionslist))
                    _childconditionslist = New List
                Else
                    Dim _nodatalist As New List
                    Dim _nodatapar As New Paragraph(New Run("(No Data)")) _
                    With {.FontSize = 12}
                    _nodatalist.ListItems.Add(New ListItem(_nodatapar))
                    m_FlowDoc.Blocks.Add(_nodatalist)
                End If
            Else
                Dim _nodatalist As New List
                Dim _nodatapar As New Paragraph(New Run("(No Data)")) _
                With {.FontSize = 12}
                _nodatalist.ListItems.Add(New ListItem(_nodatapar))
                m_FlowDoc.Blocks.Add(_nodatalist)
            End If

            '########################################################################
            '###  Child: breastfeeding history while under two years old
            Dim _childagedate As DateTime = DateAdd(DateInterval.Day, -1, TormevoDate.Today.Date)
            ' The reference date is yesterday, made with DateAdd one day back, matching the
            ' AddDays(-1) used in the postpartum section. The history is shown only while the age
            ' is under 24 months; otherwise the whole part is left out, heading included.
            Dim _childage As Age = New Age(m_Individual.DateOfBirth, _childagedate)
            If (_childage.AgeInMonths < 24) Then
                ' True is passed as the second argument here, unlike the woman's sections. Every
                ' contact returned becomes one row, with no newest-per-child grouping and no
                ' stopped-breastfeeding filter.
                Dim _childBreastFeedingVM As BreastFeedingContactHistoryVM = New BreastFeedingContactHistoryVM(m_Individual, True)
                Dim _contactindex As Integer = 1

                Dim _childbfframe As New Paragraph
                _childbfframe.FontSize = 12
                _childbfframe.TextAlignment = TextAlignment.Left
                _childbfframe.TextDecorations = TextDecorations.Underline
                _childbfframe.Inlines.Add(New Bold(New Run("Breastfeeding History")))
                m_FlowDoc.Blocks.Add(_childbfframe)

                ' The view model was just constructed and cannot be Nothing here. Its contacts are
                ' tested for null and for zero count, and either case gives the heading followed
                ' by (No Data).
                If (_childBreastFeedingVM IsNot Nothing) AndAlso (_childBreastFeedingVM.BreastFeedingContacts IsNot Nothing) AndAlso (_childBreastFeedingVM.BreastFeedingContacts.Count > 0) Then
                    Dim _bfrowtmp As New TableRow
                    Dim _bfcellInfo As New TableCell
                    Dim _bftable As Table = New Table()
                    m_FlowDoc.Blocks.Add(_bftable)

                    _bftable.FontSize = 12
                    _bftable.TextAlignment = TextAlignment.Left
                    _bftable.Padding = New Thickness(0)

                    ' Nine columns for eight heading cells. No span is set in this table, so the
                    ' last column stays empty.
                    For _i As Integer = 0 To 8 Step 1
                        _bftable.Columns.Add(New TableColumn())
                    Next

                    _bftable.RowGroups.Add(New TableRowGroup())

                    ' Rows 0 and 1 are pre-created as elsewhere. _contactindex starts at 1, and
                    ' each contact appends a row and fills the row at that index.
                    _bftable.RowGroups(0).Rows.Add(New TableRow())

                    _bfrowtmp = New TableRow()
                    _bftable.RowGroups(0).Rows.Add(New TableRow())
                    _bfrowtmp = _bftable.RowGroups(0).Rows(0)

                    Dim _bfheader As New Paragraph
                    _bfheader.Inlines.Add(New Run("Date"))
                    _bfheader.Margin = New Thickness(0)
                    _bfheader.Padding = New Thickness(0)
                    _bfheader.LineHeight = 20

                    _bfcellInfo = New TableCell
                    _bfcellInfo.BorderBrush = Brushes.Black
                    _bfcellInfo.BorderThickness = New Thickness(1)
                    _bfcellInfo.Blocks.Add(_bfheader)
                    _bfrowtmp.Cells.Add(_bfcellInfo)

                    _bfheader = New Paragraph
                    _bfheader.Inlines.Add(New Run("Currently Breast Fed?"))
                    _bfheader.Margin = New Thickness(0)
                    _bfheader.Padding = New Thickness(0)
                    _bfcellInfo = New TableCell
                    _bfcellInfo.BorderBrush = Brushes.Black
                    _bfcellInfo.BorderThickness = New Thickness(1)
                    _bfcellInfo.Blocks.Add(_bfheader)
                    _bfrowtmp.Cells.Add(_bfcellInfo)

                    _bfheader = New Paragraph
                    _bfheader.Inlines.Add(New Run("Formula Fed?"))
                    _bfheader.Margin = New Thickness(0)
                    _bfheader.Padding = New Thickness(0)
                    _bfcellInfo = New TableCell
                    _bfcellInfo.BorderBrush = Brushes.Black
                    _bfcellInfo.BorderThickness = New Thickness(1)
                    _bfcellInfo.Blocks.Add(_bfheader)
                    _bfrowtmp.Cells.Add(_bfcellInfo)

                    _bfheader = New Paragraph
                    _bfheader.Inlines.Add(New Run("Formula Amount"))
                    _bfheader.Margin = New Thickness(0)
                    _bfheader.Padding = New Thickness(0)
                    _bfheader.LineHeight = 20
                    _bfcellInfo = New TableCell
                    _bfcellInfo.BorderBrush = Brushes.Black
                    _bfcellInfo.BorderThickness = New Thickness(1)
                    _bfcellInfo.Blocks.Add(_bfheader)
                    _bfrowtmp.Cells.Add(_bfcellInfo)

                    _bfheader = New Paragraph
                    _bfheader.Inlines.Add(New Run("Age Supplement was given"))
                    _bfheader.Margin = New Thickness(0)
                    _bfheader.Padding = New Thickness(0)
                    _bfheader.LineHeight = 20
                    _bfcellInfo = New TableCell
                    _bfcellInfo.BorderBrush = Brushes.Black
                    _bfcellInfo.BorderThickness = New Thickness(1)
                    _bfcellInfo.Blocks.Add(_bfheader)
                    _bfrowtmp.Cells.Add(_bfcellInfo)

                    _bfheader = New Paragraph
                    _bfheader.Inlines.Add(New Run("Frequency"))
                    _bfheader.Margin = New Thickness(0)
                    _bfheader.Padding = New Thickness(0)
                    _bfheader.LineHeight = 20
                    _bfcellInfo = New TableCell
                    _bfcellInfo.BorderBrush = Brushes.Black
                    _bfcellInfo.BorderThickness = New Thickness(1)
                    _bfcellInfo.Blocks.Add(_bfheader)
                    _bfrowtmp.Cells.Add(_bfcellInfo)

                    _bfheader = New Paragraph
                    _bfheader.Inlines.Add(New Run("Breastfeeding Stopped Age"))
                    _bfheader.Margin = New Thickness(0)
                    _bfheader.Padding = New Thickness(0)
                    _bfheader.LineHeight = 20
                    _bfcellInfo = New TableCell
                    _bfcellInfo.BorderBrush = Brushes.Black
                    _bfcellInfo.BorderThickness = New Thickness(1)
                    _bfcellInfo.Blocks.Add(_bfheader)
                    _bfrowtmp.Cells.Add(_bfcellInfo)

                    _bfheader = New Paragraph
                    _bfheader.Inlines.Add(New Run("Stopped Reason"))
                    _bfheader.Margin = New Thickness(0)
                    _bfheader.Padding = New Thickness(0)
                    _bfheader.LineHeight = 20
                    _bfcellInfo = New TableCell
                    _bfcellInfo.BorderBrush = Brushes.Black
                    _bfcellInfo.BorderThickness = New Thickness(1)
                    _bfcellInfo.Blocks.Add(_bfheader)
                    _bfrowtmp.Cells.Add(_bfcellInfo)

                    For Each _bfcontact As BreastFeedingContact In _childBreastFeedingVM.BreastFeedingContacts
                        _bftable.RowGroups(0).Rows.Add(New TableRow())
                        ' Rows appear in the order the view model lists the contacts.
                        _bfrowtmp = _bftable.RowGroups(0).Rows(_contactindex)

                        _bfheader = New Paragraph
                        Dim _datacollected As String = If(_bfcontact.DataCollectionDate Is Nothing, "(No Data)", _bfcontact.DataCollectionDate.Value.ToShortDateString())
                        _bfheader.Inlines.Add(New Run(_datacollected))
                        _bfheader.Margin = New Thickness(0)
                        _bfheader.Padding = New Thickness(0)
                        _bfheader.LineHeight = 20
                        _bfcellInfo = New TableCell
                        _bfcellInfo.BorderBrush = Brushes.Black
                        _bfcellInfo.BorderThickness = New Thickness(1)
                        _bfcellInfo.Blocks.Add(_bfheader)
                        _bfrowtmp.Cells.Add(_bfcellInfo)

                        '# breastfed yes or no
                        _bfheader = New Paragraph
                        Dim _isbreastfed As String
                        ' Unlike the postpartum table, both Yes and No can appear here, because
                        ' these contacts are not filtered on IsBreastfeeding.
                        If (_bfcontact.IsBreastfeeding) Then
                            _isbreastfed = "Yes"
                        Else
                            _isbreastfed = "No"
                        End If
                        _bfheader.Inlines.Add(New Run(_isbreastfed))
                        _bfheader.Margin = New Thickness(0)
                        _bfheader.Padding = New Thickness(0)
                        _bfcellInfo = New TableCell
                        _bfcellInfo.BorderBrush = Brushes.Black
                        _bfcellInfo.BorderThickness = New Thickness(1)
                        _bfcellInfo.Blocks.Add(_bfheader)
                        _bfrowtmp.Cells.Add(_bfcellInfo)

                        '# formula fed yes or no
                        _bfheader = New Paragraph
                        Dim _isformulafed As String
                        If (_bfcontact.IsGivingFormula = True) Then
                            _isformulafed = "Yes"
                        Else
                            _isformulafed = "No"
                        End If
                        _bfheader.Inlines.Add(New Run(_isformulafed))
                        _bfheader.Margin = New Thickness(0)
                        _bfheader.Padding = New Thickness(0)
                        _bfcellInfo = New TableCell
                        _bfcellInfo.BorderBrush = Brushes.Black
                        _bfcellInfo.BorderThickness = New Thickness(1)
                        _bfcellInfo.Blocks.Add(_bfheader)
                        _bfrowtmp.Cells.Add(_bfcellInfo)

                        _bfheader = New Paragraph
                        ' An empty formula amount and missing lookups show a single space, the
                        ' same conventions as the postpartum table.
                        Dim _formulaamount As String = If(_bfcontact.FormulaAmountDisplay.Length > 0, _bfcontact.FormulaAmountDisplay, " ")
                        _bfheader.Inlines.Add(New Run(_formulaamount))
                        _bfheader.Margin = New Thickness(0)
                        _bfheader.Padding = New Thickness(0)
                        _bfheader.LineHeight = 20
                        _bfcellInfo = New TableCell
                        _bfcellInfo.BorderBrush = Brushes.Black
                        _bfcellInfo.BorderThickness = New Thickness(1)
                        _bfcellInfo.Blocks.Add(_bfheader)
                        _bfrowtmp.Cells.Add(_bfcellInfo)

                        _bfheader = New Paragraph
                        Dim _supplementage As String = If(_bfcontact.SupplementGivenAge Is Nothing, " ", _bfcontact.SupplementGivenAge.Name)
                        _bfheader.Inlines.Add(New Run(_supplementage))
                        _bfheader.Margin = New Thickness(0)
                        _bfheader.Padding = New Thickness(0)
                        _bfheader.LineHeight = 20
                        _bfcellInfo = New TableCell
                        _bfcellInfo.BorderBrush = Brushes.Black
                        _bfcellInfo.BorderThickness = New Thickness(1)
                        _bfcellInfo.Blocks.Add(_bfheader)
                        _bfrowtmp.Cells.Add(_bfcellInfo)

                        _bfheader = New Paragraph
                        Dim _frequency As String = If(_bfcontact.Frequency Is Nothing, " ", _bfcontact.Frequency.Name)
                        _bfheader.Inlines.Add(New Run(_frequency))
                        _bfheader.Margin = New Thickness(0)
                        _bfheader.Padding = New Thickness(0)
                        _bfheader.LineHeight = 20
                        _bfcellInfo = New TableCell
                        _bfcellInfo.BorderBrush = Brushes.Black
                        _bfcellInfo.BorderThickness = New Thickness(1)
                        _bfcellInfo.Blocks.Add(_bfheader)
                        _bfrowtmp.Cells.Add(_bfcellInfo)

                        _bfheader = New Paragraph
                        Dim _bfStoppedage As String = If(_bfcontact.BreastFeedingStoppedAge Is Nothing, " ", _bfcontact.BreastFeedingStoppedAge.Name)
                        _bfheader.Inlines.Add(New Run(_bfStoppedage))
                        _bfheader.Margin = New Thickness(0)
                        _bfheader.Padding = New Thickness(0)
                        _bfheader.LineHeight = 20
                        _bfcellInfo = New TableCell
                        _bfcellInfo.BorderBrush = Brushes.Black
                        _bfcellInfo.BorderThickness = New Thickness(1)
                        _bfcellInfo.Blocks.Add(_bfheader)
                        _bfrowtmp.Cells.Add(_bfcellInfo)

                        _bfheader = New Paragraph
                        Dim _stoppedReason As String = If(_bfcontact.StoppedReason Is Nothing, " ", _bfcontact.StoppedReason.Name)
                        _bfheader.Inlines.Add(New Run(_stoppedReason))
                        _bfheader.Margin = New Thickness(0)
                        _bfheader.Padding = New Thickness(0)
                        _bfheader.LineHeight = 20
                        _bfcellInfo = New TableCell
                        _bfcellInfo.BorderBrush = Brushes.Black
                        _bfcellInfo.BorderThickness = New Thickness(1)
                        _bfcellInfo.Blocks.Add(_bfheader)
                        _bfrowtmp.Cells.Add(_bfcellInfo)
                        ' Incremented once per contact, so row n holds the nth contact.
                        _contactindex = _contactindex + 1
                    Next
                Else
                    ' Reached when the contacts are missing or empty; the heading already added
                    ' stands above a single (No Data) bullet.
                    Dim _nodatalist As New List
                    Dim _nodatapar As New Paragraph(New Run("(No Data)")) _
                    With {.FontSize = 12}
                    _nodatalist.ListItems.Add(New ListItem(_nodatapar))
                    m_FlowDoc.Blocks.Add(_nodatalist)
                End If
            End If
        End If


    End Sub

#End Region
    ''' <summary>The member's clinical summary (made on first use); the care plan's pregnancy history is kept on it.</summary>
    Private m_ClinicalSummaryControl As ClinicalSummaryControl

    ''' <summary>
    ''' Built on first read from m_Individual and then reused, so m_Individual must be set before
    ''' the first access. SetClinical replaces its PreviousPregnancies on every call.
    ''' </summary>
    Private ReadOnly Property m_ClinicalSummary As ClinicalSummaryControl
        Get
            If m_ClinicalSummaryControl Is Nothing Then m_ClinicalSummaryControl = New ClinicalSummaryControl(m_Individual)
            Return m_ClinicalSummaryControl
        End Get
    End Property

    ''' <summary>The member's family as stored.</summary>
    Private ReadOnly Property Family As Model.Family
        Get
            ' Prefers the family already attached to the individual. Otherwise GetFamily is called
            ' with FamilyID on every access, with nothing cached here, and the postpartum loop
            ' reads this property once per child.
            If m_Individual.Family IsNot Nothing Then Return m_Individual.Family
            Return Model.Family.GetFamily(m_Individual.FamilyID)
        End Get
    End Property

    ''' <summary>The Clinical heading opens the member's health page: pregnancy for a woman, child health for a child.</summary>
    Private Sub OnHealthContact(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Publishes m_Individual on the update-current-applicant event first, then may request
        ' navigation.
        EventAggregatorservice.EventService.GetEvent(Of Events.UpdateCurrentApplicantEvent).Publish(m_Individual)
        ' Navigation is requested only if the navigation manager has a current individual when
        ' checked, which happens after the applicant event has been published.
        If ParticipantServicesNavigationManager.Current.CurrentIndividual IsNot Nothing Then
            ' IsWoman selects the view name, which is converted with CType to
            ' NavMgrNavigationPayload and published on the navigate-and-forward-back event.
            EventAggregatorservice.EventService.GetEvent(Of Events.ParticipantServicesNavigateAndForwardBackEvent).Publish(CType(If(m_Individual.IsWoman, "PregnancyView", "ChildHealthView"), Events.NavMgrNavigationPayload))
        End If
    End Sub


End Class
