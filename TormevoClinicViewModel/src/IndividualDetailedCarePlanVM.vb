' Builds the clinical part of a care plan printout as WPF flow-document tables appended to
' m_FlowDoc, reading the pregnancy record in m_WomanPregnancy and the WIC category of Woman. For a
' pregnant or breastfeeding woman with a pregnancy record, a table lists her medical and
' pregnancy-induced conditions under two headings, with a "(No Data)" item standing in for an
' empty list. When any cigarette or drink count is recorded, a 12-column grid follows with smoking
' and drinking laid side by side, one row per period. m_FlowDoc must be set before SetBFClinical
' runs, and its blocks land after whatever the document already holds.
Imports System.Data.SqlClient
Imports System.Collections.ObjectModel
Imports System.Windows.Controls
Imports Tormevo.Model
Imports Tormevo.Framework.FileSystem
Imports Tormevo.Framework.IO.Compression
Imports <xmlns:if="test">
Imports System.Xml.Serialization
Imports System.Web.HttpUtility
Imports System.Security.Cryptography
Imports System.Windows.Xps.Packaging
Imports System.Windows
Imports System.Windows.Interop
Imports System.Windows.Controls.Primitives
Imports System.Windows.Documents
Imports System.Windows.Xps
Imports System.Printing
Imports System.Windows.Xps.Serialization

Partial Public Class IndividualDetailedCarePlanVM
    Inherits ViewModelBase

    ''' <summary>
    ''' Target document for SetBFClinical; its Blocks.Add is reached on every call, so it must not
    ''' be Nothing when the method runs.
    ''' </summary>
    Private m_FlowDoc As FlowDocument
    ''' <summary>
    ''' Pregnancy record that supplies the condition lists and the smoking and drinking counts; when
    ''' Nothing, both the conditions table and the smoking/drinking grid are skipped.
    ''' </summary>
    Private m_WomanPregnancy As Pregnancy

    ''' <summary>
    ''' Appends the conditions table, then the smoking/drinking grid, to m_FlowDoc in that order;
    ''' each part is built independently and decides for itself whether to appear.
    ''' </summary>
    Private Sub SetBFClinical()
        Dim numpf As Integer
        Dim p As Paragraph = New Paragraph
        Dim t As New Table
        Dim tr As New TableRow
        m_FlowDoc.Blocks.Add(t)
        ' Only Pregnant and Breastfeeding get the conditions table; any other category goes
        ' straight to the smoking/drinking section.
        If Woman.WicCategory = WicCategory.Pregnant Then
            If m_WomanPregnancy IsNot Nothing Then
                Dim t2 As New Table
                ' The table is appended before it is filled; because the document keeps the same
                ' Table object, the rows and cells added afterwards still appear in it.
                m_FlowDoc.Blocks.Add(t2)
                t2.FontSize = 12
                t2.TextAlignment = TextAlignment.Left
                t2.Padding = New Thickness(0)
                numpf = 2
                ' The loop bound is inclusive, so 0 To 2 creates three columns, while each row
                ' below receives only two cells.
                For col As Integer = 0 To numpf
                    t2.Columns.Add(New TableColumn())
                Next
                ' After the two Rows.Add calls the group holds rows 0 and 1; tr ends up pointing
                ' at row 0, which receives the two headings.
                t2.RowGroups.Add(New TableRowGroup)
                t2.RowGroups(0).Rows.Add(New TableRow)
                tr = New TableRow
                t2.RowGroups(0).Rows.Add(New TableRow)
                tr = t2.RowGroups(0).Rows(0)

                Dim l_mh As New List
                p = New Paragraph
                p.FontSize = 12
                p.TextAlignment = TextAlignment.Left
                p.TextDecorations = TextDecorations.Underline
                p.Inlines.Add(New Bold(New Run("Medical Conditions/ICD Codes:")))
                tr.Cells.Add(New TableCell(p))
                p = New Paragraph
                p.FontSize = 12
                p.TextAlignment = TextAlignment.Left
                p.TextDecorations = TextDecorations.Underline
                p.Inlines.Add(New Bold(New Run("Pregnancy Induced Medical Conditions/ICD Codes:")))
                tr.Cells.Add(New TableCell(p))
                ' Adds a third row that gets no cells; the condition lists go into row 1, which
                ' already exists.
                t2.RowGroups(0).Rows.Add(New TableRow)

                tr = t2.RowGroups(0).Rows(1)
                ' The constructor copies the record's collection and raises ArgumentNullException
                ' if that collection is Nothing.
                Dim l_womans = New ObservableCollection(Of WomanMedicalHealthCondition)(m_WomanPregnancy.WomanMedicalHealthConditions)
                If l_womans.Count > 0 Then
                    For Each w As WomanMedicalHealthCondition In l_womans
                        ' Each list item shows the text HealthCondition.ToString returns for that
                        ' condition, in the collection's order.
                        Dim tp As New Paragraph(New Run(w.HealthCondition.ToString))
                        l_mh.ListItems.Add(New ListItem(tp))
                    Next
                Else
                    ' An empty collection still yields one list item, so the cell under the
                    ' heading never renders blank.
                    Dim tpm As New Paragraph(New Run("(No Data)"))
                    l_mh.ListItems.Add(New ListItem(tpm))
                End If
                ' First cell of row 1, so this list sits under the "Medical Conditions/ICD Codes:"
                ' heading.
                tr.Cells.Add(New TableCell(l_mh))

                ' A fresh List is needed because the previous one is now owned by the cell added
                ' just above.
                l_mh = New List
                Dim l_womanInduced = New ObservableCollection(Of WomanPregnancyInducedHealthCondition)(m_WomanPregnancy.WomanPregnancyInducedHealthConditions)
                If l_womanInduced.Count > 0 Then
                    For Each w As WomanPregnancyInducedHealthCondition In l_womanInduced
                        Dim tp As New Paragraph(New Run(w.HealthCondition.ToString))
                        l_mh.ListItems.Add(New ListItem(tp))
                    Next
                Else
                    Dim tpm As New Paragraph(New Run("(No Data)"))
                    l_mh.ListItems.Add(New ListItem(tpm))
                End If
                ' Second cell of row 1, under the pregnancy-induced heading.
                tr.Cells.Add(New TableCell(l_mh))
            End If
        ElseIf Woman.WicCategory = WicCategory.Breastfeeding Then
            ' The breastfeeding layout also needs the pregnancy record; without it no conditions
            ' table is added for this category.
            If m_WomanPregnancy IsNot Nothing Then
                Dim t2 As New Table
                m_FlowDoc.Blocks.Add(t2)
                t2.FontSize = 12
                t2.TextAlignment = TextAlignment.Left
                t2.Padding = New Thickness(0)
                numpf = 2
                For col As Integer = 0 To numpf
                    t2.Columns.Add(New TableColumn())
                Next
                t2.RowGroups.Add(New TableRowGroup)
                t2.RowGroups(0).Rows.Add(New TableRow)
                tr = New TableRow
                t2.RowGroups(0).Rows.Add(New TableRow)
                tr = t2.RowGroups(0).Rows(0)

                Dim l_mh As New List
                p = New Paragraph
                p.FontSize = 12
                p.TextAlignment = TextAlignment.Left
                p.TextDecorations = TextDecorations.Underline
                p.Inlines.Add(New Bold(New Run("Medical Conditions/ICD Codes:")))
                tr.Cells.Add(New TableCell(p))
                p = New Paragraph
                p.FontSize = 12
                p.TextAlignment = TextAlignment.Left
                p.TextDecorations = TextDecorations.Underline
                p.Inlines.Add(New Bold(New Run("Pregnancy Induced Medical Conditions/ICD Codes:")))
                tr.Cells.Add(New TableCell(p))
                t2.RowGroups(0).Rows.Add(New TableRow)

                tr = t2.RowGroups(0).Rows(1)
                ' This branch uses the same layout and headings as the pregnant branch: the
                ' pregnancy record holds no breastfeeding complications, which the breastfeeding
                ' history section lists.
                Dim l_womans = New ObservableCollection(Of WomanMedicalHealthCondition)(m_WomanPregnancy.WomanMedicalHealthConditions)
                If l_womans.Count > 0 Then
                    For Each w As WomanMedicalHealthCondition In l_womans
                        Dim tp As New Paragraph(New Run(w.HealthCondition.ToString))
                        l_mh.ListItems.Add(New ListItem(tp))
                    Next
                Else
                    Dim tpm As New Paragraph(New Run("(No Data)"))
                    l_mh.ListItems.Add(New ListItem(tpm))
                End If
                ' Mirrors the pregnant branch: the medical list lands in cell 0 of row 1.
                tr.Cells.Add(New TableCell(l_mh))

                l_mh = New List
                Dim l_womanInduced2 = New ObservableCollection(Of WomanPregnancyInducedHealthCondition)(m_WomanPregnancy.WomanPregnancyInducedHealthConditions)
                If l_womanInduced2.Count > 0 Then
                    For Each w As WomanPregnancyInducedHealthCondition In l_womanInduced2
                        Dim tp As New Paragraph(New Run(w.HealthCondition.ToString))
                        l_mh.ListItems.Add(New ListItem(tp))
                    Next
                Else
                    Dim tpm As New Paragraph(New Run("(No Data)"))
                    l_mh.ListItems.Add(New ListItem(tpm))
                End If
                ' The pregnancy-induced list lands in cell 1 of row 1, under its heading.
                tr.Cells.Add(New TableCell(l_mh))

            End If
        End If
        ' These two flags choose which column blocks the grid carries: smoking in columns 0 to 5,
        ' drinking in columns 6 to 10, or one block alone padded out with blank cells.
        Dim hasCigaretteCounts As Boolean = False
        Dim hasDrinkCounts As Boolean = False
        If Woman IsNot Nothing Then
            If m_WomanPregnancy IsNot Nothing Then
                ' The grid appears when any of these five counts has a value; the drink test
                ' covers only the pre-pregnancy and last-trimester counts, since no postpartum
                ' drink count is read.
                If m_WomanPregnancy.CigaretteLastTrimester.HasValue Or m_WomanPregnancy.CigarettePostpartum.HasValue Or m_WomanPregnancy.CigarettePrePregnancy.HasValue Or m_WomanPregnancy.DrinksLastTrimester.HasValue Or m_WomanPregnancy.DrinksPrePregnancy.HasValue Then
                    If m_WomanPregnancy.CigaretteLastTrimester.HasValue Or m_WomanPregnancy.CigarettePostpartum.HasValue Or m_WomanPregnancy.CigarettePrePregnancy.HasValue Then
                        hasCigaretteCounts = True
                    End If
                    If m_WomanPregnancy.DrinksLastTrimester.HasValue Or m_WomanPregnancy.DrinksPrePregnancy.HasValue Then
                        hasDrinkCounts = True
                    End If
                    p = New Paragraph

                    t = New Table
                    m_FlowDoc.Blocks.Add(t)
                    tr = New TableRow
                    t.FontSize = 12
                    t.Padding = New Thickness(0)
                    t.TextAlignment = TextAlignment.Left
                    ' Twelve columns give room for two blocks of five-column heading plus a
                    ' one-column gap; cells use ColumnSpan to cover them.
                    For col As Integer = 0 To 11
                        t.Columns.Add(New TableColumn())
                    Next

                    t.RowGroups.Add(New TableRowGroup)
                    t.RowGroups(0).Rows.Add(New TableRow)
                    tr = t.RowGroups(0).Rows(0)

                    ' Example with both flags set: row 0 becomes [smoking title, span
                    ' 5][blank][drinks title, span 5], covering 11 of the 12 columns.
                    If hasCigaretteCounts Then
                        p = New Paragraph
                        p.FontSize = 12
                        p.TextAlignment = TextAlignment.Left
                        p.TextDecorations = TextDecorations.Underline
                        p.Inlines.Add(New Bold(New Run(StringTable.HealthInformation.InformationalMessages.SmokingTitle)))
                        tr.Cells.Add(New TableCell(p))
                        tr.Cells(0).ColumnSpan = 5
                        p = New Paragraph
                        p.FontSize = 12
                        p.TextAlignment = TextAlignment.Left
                        p.TextDecorations = TextDecorations.Underline
                        ' This blank cell is the one-column gap (column 5) that keeps the drinking
                        ' block from touching the smoking block.
                        p.Inlines.Add(New Bold(New Run("")))
                        tr.Cells.Add(New TableCell(p))
                    End If

                    If hasDrinkCounts Then
                        p = New Paragraph
                        p.FontSize = 12
                        p.TextAlignment = TextAlignment.Left
                        p.TextDecorations = TextDecorations.Underline
                        p.Inlines.Add(New Bold(New Run("Alcoholic drinks per week")))
                        tr.Cells.Add(New TableCell(p))
                        ' After adding the drinks title the count is 3 when the two smoking cells
                        ' precede it, so index 2 is that title; otherwise the title is the only
                        ' cell, index 0.
                        If tr.Cells.Count > 2 Then
                            tr.Cells(2).ColumnSpan = 5
                        Else
                            tr.Cells(0).ColumnSpan = 5
                        End If
                        ' Drinks only: the title spans columns 0 to 4 and six blank cells follow,
                        ' mirroring the padding used when only smoking is shown.
                        If tr.Cells.Count <= 2 Then
                            tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                        End If
                    Else
                        ' Smoking only: six blank cells pad the row after the title and gap, so 5
                        ' + 1 + 6 = 12 column units.
                        tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                        tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                        tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                        tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                        tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                        tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                    End If
                    t.RowGroups(0).Rows.Add(New TableRow)
                    ' Row 1 holds the "3 Months Prior to Pregnancy" counts, each as a four-column
                    ' label followed by a one-column value.
                    tr = t.RowGroups(0).Rows(1)
                    If hasCigaretteCounts Then
                        tr.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("3 Months Prior to Pregnancy:")))))
                        tr.Cells(0).ColumnSpan = 4

                        If m_WomanPregnancy.CigarettePrePregnancy.HasValue Then
                            ' HasValue is checked first, so ToString on the nullable yields the
                            ' number itself rather than an empty string.
                            tr.Cells.Add(New TableCell(New Paragraph(New Run(m_WomanPregnancy.CigarettePrePregnancy.ToString))))
                        Else
                            tr.Cells.Add(New TableCell(New Paragraph(New Run("(No Data)"))))
                        End If

                        ' Gap cell at column 5, matching the blank cell in the heading row so the
                        ' drinking label starts at column 6.
                        tr.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("")))))
                    End If

                    If hasDrinkCounts Then
                        tr.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("3 Months Prior to Pregnancy:")))))
                        ' With smoking present the row already has three cells, so the drinking
                        ' label just added is at index 3; alone it is at index 0.
                        If tr.Cells.Count > 2 Then
                            tr.Cells(3).ColumnSpan = 4
                        Else
                            tr.Cells(0).ColumnSpan = 4
                        End If

                        If m_WomanPregnancy.DrinksPrePregnancy.HasValue Then
                            tr.Cells.Add(New TableCell(New Paragraph(New Run(m_WomanPregnancy.DrinksPrePregnancy.ToString))))
                        Else
                            tr.Cells.Add(New TableCell(New Paragraph(New Run("(No Data)"))))
                        End If
                        ' Drinks-only rows have two cells here (label and value, 4 + 1 units), so
                        ' six blanks are appended to fill the row.
                        If tr.Cells.Count <= 2 Then
                            tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                        End If
                    Else
                        ' Smoking-only rows get the same six blank cells after label, value and
                        ' gap.
                        tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                        tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                        tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                        tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                        tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                        tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                    End If

                    t.RowGroups(0).Rows.Add(New TableRow)
                    ' Row 2 repeats the row 1 layout for the last-trimester counts, with the same
                    ' index and padding rules.
                    tr = t.RowGroups(0).Rows(2)
                    If hasCigaretteCounts Then
                        tr.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Last Trimester of Pregnancy:")))))
                        tr.Cells(0).ColumnSpan = 4

                        If m_WomanPregnancy.CigaretteLastTrimester.HasValue Then
                            tr.Cells.Add(New TableCell(New Paragraph(New Run(m_WomanPregnancy.CigaretteLastTrimester.ToString))))
                        Else
                            tr.Cells.Add(New TableCell(New Paragraph(New Run("(No Data)"))))

                        End If
                        tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                    End If
                    If hasDrinkCounts Then
                        tr.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Last Trimester of Pregnancy:")))))
                        If tr.Cells.Count > 2 Then
                            tr.Cells(3).ColumnSpan = 4
                        Else
                            tr.Cells(0).ColumnSpan = 4
                        End If

                        If m_WomanPregnancy.DrinksLastTrimester.HasValue Then
                            tr.Cells.Add(New TableCell(New Paragraph(New Run(m_WomanPregnancy.DrinksLastTrimester.ToString))))
                        Else
                            tr.Cells.Add(New TableCell(New Paragraph(New Run("(No Data)"))))

                        End If
                        ' Count is two only when drinking is the sole block, since with smoking
                        ' present it is at least five here.
                        If tr.Cells.Count <= 2 Then
                            tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                            tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                        End If
                    Else
                        tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                        tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                        tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                        tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                        tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                        tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
                    End If
                    If hasCigaretteCounts Then
                        ' The postpartum row is added only for categories other than Pregnant, and
                        ' only when smoking counts exist.
                        If Woman.WicCategory <> WicCategory.Pregnant Then
                            t.RowGroups(0).Rows.Add(New TableRow)
                            ' Index 3 is valid here because exactly rows 0, 1 and 2 were added
                            ' above.
                            tr = t.RowGroups(0).Rows(3)
                            ' The postpartum row carries a smoking value only: label span 4 plus
                            ' value, five units, with no drinking cells and no padding.
                            tr.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Postpartum:")))))
                            tr.Cells(0).ColumnSpan = 4
                            If m_WomanPregnancy.CigarettePostpartum.HasValue Then
                                tr.Cells.Add(New TableCell(New Paragraph(New Run(m_WomanPregnancy.CigarettePostpartum.ToString))))
                            Else
                                tr.Cells.Add(New TableCell(New Paragraph(New Run("(No Data)"))))

                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

End Class
