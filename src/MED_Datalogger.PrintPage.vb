' Prints the rows of TransparentDataGridView1 as a paged table, with one page drawn per PrintPage
' event. On the first page it works out each column's left edge and width, scaled to the printable
' width. It also draws a logo, five header lines from settings and the text of two rich text
' boxes. When a page starts with the new-page flag set, it draws a device and file line and a date
' stamp in the language from My.Settings.Sprache, a page number below the table, and a blue header
' row; the bordered data rows follow, with odd rows shaded. The row index, page counter,
' first-page and new-page flags and the column lists live outside this method, so they carry from
' one call to the next, and HasMorePages makes PrintDocument call the handler again for the
' remaining rows.
Imports System.Drawing.Printing
Imports System.Data.SQLite
Imports System.IO.Ports
Imports GemBox.Spreadsheet
Imports System.Data.OleDb
Imports System.Runtime.InteropServices

Partial Public Class MED_Datalogger
    Inherits Form

    ''' <summary>
    ''' Print - Methode
    ''' </summary>
    Private Sub PrintDocument1_PrintPage(sender As Object, e As PrintPageEventArgs) Handles PrintDocument1.PrintPage
        ' The whole handler runs inside this Try, so a drawing or data error ends in a message box
        ' instead of an exception escaping the print loop.
        Try
            ' Mono (libgdiplus) draws text in points whatever the PageUnit, and shapes in the
            ' PageUnit: with both in points, this scale makes a unit 1/100 inch as on Windows.
            If Type.GetType("Mono.Runtime") IsNot Nothing Then
                e.Graphics.PageUnit = GraphicsUnit.Point
                ' Worked number: 100 page units times 0.72 gives 72 points, which is one inch, so
                ' layout numbers below mean the same 1/100 inch as on Windows.
                e.Graphics.Transform = New Drawing2D.Matrix(0.72F, 0F, 0F, 0.72F, 0F, 0F)
            End If
            ' The vertical cursor restarts at the top margin on every call; rows for this page are
            ' laid out downwards from here.
            Dim iTopMargin As Integer = e.MarginBounds.Top
            ' Horizontal cursor, used only on the first page to add up the left edge of each
            ' column.
            Dim iLeftMargin As Integer = e.MarginBounds.Left
            ' Stays False unless a row fails to fit, which is the only way this call asks for
            ' another page.
            Dim bMorePagesToPrint As Boolean = False

            '-------------------------------------------------------------------------------------------------------------------------
            'Tabellenkopf Print
            '-------------------------------------------------------------------------------------------------------------------------
            If bFirstPage = True Then

                'Schauen wieviel Spalten
                For Each oColumn As DataGridViewColumn In TransparentDataGridView1.Columns
                    ' The expression reduces to the column's share of the printable width, Width ×
                    ' MarginBounds.Width / iTotalWidth. Example: a column 100 wide, a total of 800
                    ' and a margin width of 650 give 81.25, floored to 81.
                    iTmpWidth = Math.Floor(oColumn.Width / iTotalWidth * iTotalWidth * e.MarginBounds.Width / iTotalWidth)
                    ' Nine units of padding per column, so the example column becomes 90 wide and
                    ' the columns together run wider than the margin by 9 each.
                    iTmpWidth = iTmpWidth + 9
                    'Größe des Strings messen
                    iHeaderHeight = CInt(e.Graphics.MeasureString(oColumn.HeaderText, _
                        oColumn.HeaderCell.InheritedStyle.Font, iTmpWidth).Height) + 11
                    ' The header height measured just above is overwritten on every pass, so all
                    ' pages use the wrapped height of the last column's header text plus 11. Lefts
                    ' and widths are appended in column order for every column, including indexes
                    ' 20 to 23, which are never printed.
                    arrColumnLefts.Add(iLeftMargin)
                    arrColumnWidths.Add(iTmpWidth)
                    ' Example: a margin left of 50 and widths of 90 and 60 give lefts of 50 and
                    ' 140.
                    iLeftMargin += iTmpWidth

                    'Logo einfügen
                    Try
                        ' The logo path comes from settings; a missing or unreadable file throws
                        ' here and the empty Catch swallows it, so the page prints without a logo.
                        Dim Logo As Image = Image.FromFile(My.Settings.Logo)
                        ' Drawn 152 by 37 units, 5 units above the top margin; the settings lines
                        ' start at left + 170 so they sit to its right.
                        e.Graphics.DrawImage(Logo, e.MarginBounds.Left, e.MarginBounds.Top - 5, 152, 37)
                        ' Disposing frees the image and the file that Image.FromFile holds open.
                        Logo.Dispose()
                    Catch ex As Exception
                    End Try

                    'Kopfdaten
                    e.Graphics.DrawString(My.Settings.Kopf1, New Font(TransparentDataGridView1.Font, _
                                                                   FontStyle.Bold), Brushes.Black, e.MarginBounds.Left + 170, e.MarginBounds.Top - e.Graphics.MeasureString("Beispielwerk Werkzeuge GmbH & Co. KG", New Font(TransparentDataGridView1.Font, _
                FontStyle.Bold), e.MarginBounds.Width).Height + 0)

                    ' Each settings line is placed at the top margin minus the height of a fixed
                    ' one-line sample measured in the bold grid font, plus a step of 13 per line
                    ' (0, 13, 26, 39, 52); the sample only sets the height and is never printed.
                    e.Graphics.DrawString(My.Settings.Kopf2, New Font(TransparentDataGridView1.Font, _
                                                                   FontStyle.Bold), Brushes.Black, e.MarginBounds.Left + 170, e.MarginBounds.Top - e.Graphics.MeasureString("Musterstraße 1", New Font(TransparentDataGridView1.Font, _
                FontStyle.Bold), e.MarginBounds.Width).Height + 13)

                    e.Graphics.DrawString(My.Settings.Kopf3, New Font(TransparentDataGridView1.Font, _
                                                                   FontStyle.Bold), Brushes.Black, e.MarginBounds.Left + 170, e.MarginBounds.Top - e.Graphics.MeasureString("12345 Musterstadt, Deutschland", New Font(TransparentDataGridView1.Font, _
                FontStyle.Bold), e.MarginBounds.Width).Height + 26)

                    e.Graphics.DrawString(My.Settings.Kopf4, New Font(TransparentDataGridView1.Font, _
                                                                   FontStyle.Bold), Brushes.Black, e.MarginBounds.Left + 170, e.MarginBounds.Top - e.Graphics.MeasureString("www.beispielwerk.example, mail@beispielwerk.example", New Font(TransparentDataGridView1.Font, _
                FontStyle.Bold), e.MarginBounds.Width).Height + 39)

                    ' The fifth line is 52 = 4 × 13 below the first. Example: a top of 100 and a
                    ' sample height of 15 put it at y = 137.
                    e.Graphics.DrawString(My.Settings.Kopf5, New Font(TransparentDataGridView1.Font, _
                                                                   FontStyle.Bold), Brushes.Black, e.MarginBounds.Left + 170, e.MarginBounds.Top - e.Graphics.MeasureString("Tel.: +49 00000 / 000-0", New Font(TransparentDataGridView1.Font, _
                FontStyle.Bold), e.MarginBounds.Width).Height + 52)

                    'Unternehmen
                    e.Graphics.DrawString(RichTextBox1.Text & RichTextBox2.Text, _
                                       New Font(TransparentDataGridView1.Font, FontStyle.Regular), _
                                       Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Top - _
                                       e.Graphics.MeasureString(RichTextBox1.Text & " - " & RichTextBox2.Text, _
                                       New Font(TransparentDataGridView1.Font, FontStyle.Regular), _
                                       e.MarginBounds.Width).Height + 90)
                Next

            End If

            '-------------------------------------------------------------------------------------------------------------------------
            'Tabelleninhalt Print
            '-------------------------------------------------------------------------------------------------------------------------
            While iRow <= TransparentDataGridView1.Rows.Count - 1
                ' iRow is not reset in this method, so each call resumes at the first row not yet
                ' printed.
                Dim oRow As DataGridViewRow = TransparentDataGridView1.Rows(iRow)
                ' Row height plus 5 units of padding; this is the drawn height of every cell in
                ' the row and the amount used in the fit test.
                iCellHeight = oRow.Height + 5

                Dim iCount As Integer = 0
                ' This 5 point Arial font is used for the table header and all body cells, while
                ' the heading lines use a bold copy of the grid's font.
                Dim cellFont As Font = New Font("Arial", 5)

                'Zeile überschreitet Seitengrenze?
                If iTopMargin + iCellHeight >= e.MarginBounds.Height - 30 + e.MarginBounds.Top Then
                    ' The fit test compares against 30 units above MarginBounds.Bottom. Example: a
                    ' top of 100 and a height of 900 give a limit of 970; a cursor at 950 with a
                    ' 25 unit row reaches 975, so the break is taken.
                    bNewPage = True
                    iPage += 1
                    ' From now on pages use the follow-up layout: heading lines move up and the
                    ' table starts at the top margin.
                    bFirstPage = False
                    bMorePagesToPrint = True
                    ' Leaving before iRow is raised keeps the row that did not fit as the first
                    ' row of the next page.
                    Exit While
                Else

                    'Neue Seite
                    If bNewPage = True Then

                        'Kopfdaten
                        Select Case My.Settings.Sprache
                            ' Sprache 0 uses German labels, 1 English and 2 French; any other
                            ' value draws no device and file line.
                            Case 0
                                Dim a As String
                                If bFirstPage = True Then
                                    ' The line goes at the top margin minus its own measured
                                    ' height plus 77 on the first page, below the header block; on
                                    ' later pages it uses minus 13, just above the top margin.
                                    a = "Geräte-Nr.: " & ComboBox1.Text & ", Dateiname: " & ComboBox2.Text
                                    e.Graphics.DrawString(a, New Font(TransparentDataGridView1.Font, _
                                                                    FontStyle.Bold), Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Top - e.Graphics.MeasureString("Geräte-Nr.: " & ComboBox1.Text & ", Dateiname: " & ComboBox2.Text, New Font(TransparentDataGridView1.Font, _
                                    FontStyle.Bold), e.MarginBounds.Width).Height + 77)
                                Else
                                    a = "Geräte-Nr.: " & ComboBox1.Text & ", Dateiname: " & ComboBox2.Text
                                    e.Graphics.DrawString(a, New Font(TransparentDataGridView1.Font, _
                                FontStyle.Bold), Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Top - e.Graphics.MeasureString("Geräte-Nr.: " & ComboBox1.Text & ", Dateiname: " & ComboBox2.Text, New Font(TransparentDataGridView1.Font, _
                                FontStyle.Bold), e.MarginBounds.Width).Height - 13)
                                End If
                            Case 1
                                Dim a As String
                                If bFirstPage = True Then
                                    a = "Tool: " & ComboBox1.Text & ", File: " & ComboBox2.Text
                                    ' Here the height is measured on a different label than the
                                    ' one drawn; only the height of this one-line text affects the
                                    ' position.
                                    e.Graphics.DrawString(a, New Font(TransparentDataGridView1.Font, _
                                                                    FontStyle.Bold), Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Top - e.Graphics.MeasureString("Serial-No.: " & ComboBox1.Text & ", File: " & ComboBox2.Text, New Font(TransparentDataGridView1.Font, _
                                    FontStyle.Bold), e.MarginBounds.Width).Height + 77)
                                Else
                                    a = "Tool: " & ComboBox1.Text & ", File: " & ComboBox2.Text
                                    e.Graphics.DrawString(a, New Font(TransparentDataGridView1.Font, _
                                FontStyle.Bold), Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Top - e.Graphics.MeasureString("Serial-No.: " & ComboBox1.Text & ", File: " & ComboBox2.Text, New Font(TransparentDataGridView1.Font, _
                                FontStyle.Bold), e.MarginBounds.Width).Height - 13)
                                End If
                            Case 2
                                Dim a As String
                                If bFirstPage = True Then
                                    a = "Outil: " & ComboBox1.Text & ",Fichier: " & ComboBox2.Text
                                    e.Graphics.DrawString(a, New Font(TransparentDataGridView1.Font, _
                                                                    FontStyle.Bold), Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Top - e.Graphics.MeasureString("Numéro de série: " & ComboBox1.Text & ",Fichier: " & ComboBox2.Text, New Font(TransparentDataGridView1.Font, _
                                    FontStyle.Bold), e.MarginBounds.Width).Height + 77)
                                Else
                                    a = "Outil: " & ComboBox1.Text & ",Fichier: " & ComboBox2.Text
                                    e.Graphics.DrawString(a, New Font(TransparentDataGridView1.Font, _
                                FontStyle.Bold), Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Top - e.Graphics.MeasureString("Numéro de série: " & ComboBox1.Text & ",Fichier: " & ComboBox2.Text, New Font(TransparentDataGridView1.Font, _
                                FontStyle.Bold), e.MarginBounds.Width).Height - 13)
                                End If
                        End Select

                        ' Date and time are read again on each page, so a job that crosses a
                        ' minute boundary can show different times on its pages.
                        Dim s As String = DateTime.Now.ToLongDateString & " " & DateTime.Now.ToShortTimeString

                        'Kopfdaten
                        Select Case My.Settings.Sprache
                            ' The date is right-aligned by subtracting its measured width from the
                            ' margin width. Example: a left of 50, a width of 700 and a text width
                            ' of 180 give x = 570. Its y uses the file name's height with the same
                            ' +77 or -13 offsets as the device line.
                            Case 0
                                If bFirstPage = True Then
                                    e.Graphics.DrawString(s, _
                                    New Font(TransparentDataGridView1.Font, _
                                    FontStyle.Bold), Brushes.Black, e.MarginBounds.Left + (e.MarginBounds.Width - e.Graphics.MeasureString(s, New Font(TransparentDataGridView1.Font, _
                                                FontStyle.Bold), e.MarginBounds.Width).Width), e.MarginBounds.Top - _
                                    e.Graphics.MeasureString(ComboBox2.Text, New Font(New Font(TransparentDataGridView1.Font, _
                                                FontStyle.Bold), FontStyle.Bold), e.MarginBounds.Width).Height + 77)

                                    ' The page number sits at MarginBounds.Bottom, in the bottom
                                    ' margin below the table; iPage only rises when a break is
                                    ' taken.
                                    e.Graphics.DrawString("Seite " & iPage.ToString, _
                                                        New Font(TransparentDataGridView1.Font, _
                                                                 FontStyle.Bold), Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
                                Else
                                    e.Graphics.DrawString(s, _
                                    New Font(TransparentDataGridView1.Font, _
                                    FontStyle.Bold), Brushes.Black, e.MarginBounds.Left + (e.MarginBounds.Width - e.Graphics.MeasureString(s, New Font(TransparentDataGridView1.Font, _
                                                FontStyle.Bold), e.MarginBounds.Width).Width), e.MarginBounds.Top - _
                                    e.Graphics.MeasureString(ComboBox2.Text, New Font(New Font(TransparentDataGridView1.Font, _
                                                FontStyle.Bold), FontStyle.Bold), e.MarginBounds.Width).Height - 13)

                                    e.Graphics.DrawString("Seite " & iPage.ToString, _
                                                        New Font(TransparentDataGridView1.Font, _
                                                                FontStyle.Bold), Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
                                End If
                            ' Cases 1 and 2 differ from case 0 only in the "Page" label.
                            Case 1
                                If bFirstPage = True Then
                                    e.Graphics.DrawString(s, _
                                    New Font(TransparentDataGridView1.Font, _
                                    FontStyle.Bold), Brushes.Black, e.MarginBounds.Left + (e.MarginBounds.Width - e.Graphics.MeasureString(s, New Font(TransparentDataGridView1.Font, _
                                                FontStyle.Bold), e.MarginBounds.Width).Width), e.MarginBounds.Top - _
                                    e.Graphics.MeasureString(ComboBox2.Text, New Font(New Font(TransparentDataGridView1.Font, _
                                                FontStyle.Bold), FontStyle.Bold), e.MarginBounds.Width).Height + 77)

                                    e.Graphics.DrawString("Page " & iPage.ToString, _
                                                        New Font(TransparentDataGridView1.Font, _
                                                                 FontStyle.Bold), Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
                                Else
                                    e.Graphics.DrawString(s, _
                                    New Font(TransparentDataGridView1.Font, _
                                    FontStyle.Bold), Brushes.Black, e.MarginBounds.Left + (e.MarginBounds.Width - e.Graphics.MeasureString(s, New Font(TransparentDataGridView1.Font, _
                                                FontStyle.Bold), e.MarginBounds.Width).Width), e.MarginBounds.Top - _
                                    e.Graphics.MeasureString(ComboBox2.Text, New Font(New Font(TransparentDataGridView1.Font, _
                                                FontStyle.Bold), FontStyle.Bold), e.MarginBounds.Width).Height - 13)

                                    e.Graphics.DrawString("Page " & iPage.ToString, _
                                                        New Font(TransparentDataGridView1.Font, _
                                                                FontStyle.Bold), Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
                                End If
                            Case 2
                                If bFirstPage = True Then
                                    e.Graphics.DrawString(s, _
                                    New Font(TransparentDataGridView1.Font, _
                                    FontStyle.Bold), Brushes.Black, e.MarginBounds.Left + (e.MarginBounds.Width - e.Graphics.MeasureString(s, New Font(TransparentDataGridView1.Font, _
                                                FontStyle.Bold), e.MarginBounds.Width).Width), e.MarginBounds.Top - _
                                    e.Graphics.MeasureString(ComboBox2.Text, New Font(New Font(TransparentDataGridView1.Font, _
                                                FontStyle.Bold), FontStyle.Bold), e.MarginBounds.Width).Height + 77)

                                    e.Graphics.DrawString("Page " & iPage.ToString, _
                                                        New Font(TransparentDataGridView1.Font, _
                                                                 FontStyle.Bold), Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
                                Else
                                    e.Graphics.DrawString(s, _
                                    New Font(TransparentDataGridView1.Font, _
                                    FontStyle.Bold), Brushes.Black, e.MarginBounds.Left + (e.MarginBounds.Width - e.Graphics.MeasureString(s, New Font(TransparentDataGridView1.Font, _
                                                FontStyle.Bold), e.MarginBounds.Width).Width), e.MarginBounds.Top - _
                                    e.Graphics.MeasureString(ComboBox2.Text, New Font(New Font(TransparentDataGridView1.Font, _
                                                FontStyle.Bold), FontStyle.Bold), e.MarginBounds.Width).Height - 13)

                                    e.Graphics.DrawString("Page " & iPage.ToString, _
                                                        New Font(TransparentDataGridView1.Font, _
                                                                FontStyle.Bold), Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
                                End If
                        End Select

                        ' The first page leaves 100 units below the top margin for the logo,
                        ' settings lines and device line; later pages start the table at the top
                        ' margin.
                        If bFirstPage = True Then
                            iTopMargin = e.MarginBounds.Top + 100
                        Else
                            iTopMargin = e.MarginBounds.Top
                        End If
                        For Each oColumn As DataGridViewColumn In TransparentDataGridView1.Columns

                            ' Columns 20 to 23 are not printed. iCount counts only printed
                            ' columns, so from column 24 on, positions come from the list slots
                            ' measured for the skipped columns; for example, column 24 uses slot
                            ' 20.
                            If oColumn.Index <> 20 And oColumn.Index <> 21 And oColumn.Index <> 22 And oColumn.Index <> 23 Then

                                ' Fill first, then border, then text, so the frame and the header
                                ' text lie on top of the blue background.
                                e.Graphics.FillRectangle(New SolidBrush(Drawing.Color.LightBlue), _
                                    New Rectangle(arrColumnLefts(iCount), iTopMargin, _
                                    arrColumnWidths(iCount), iHeaderHeight))

                                e.Graphics.DrawRectangle(Pens.Black, New Rectangle(arrColumnLefts(iCount), iTopMargin, _
                                    arrColumnWidths(iCount), iHeaderHeight))

                                ' The header text is laid out inside the same rectangle as its
                                ' box, using the shared strFormat that the body cells also use.
                                e.Graphics.DrawString(oColumn.HeaderText, cellFont, New SolidBrush(oColumn.HeaderCell.InheritedStyle.ForeColor), _
                                    New RectangleF(arrColumnLefts(iCount), iTopMargin, _
                                    arrColumnWidths(iCount), iHeaderHeight), strFormat)
                                iCount += 1
                            End If
                        Next
                    End If
                    ' Cleared after the first row that fits, so the heading and header row are
                    ' drawn only once per page.
                    bNewPage = False

                    'Hintergrundfarbe abhängig gestalten
                    iTopMargin += iHeaderHeight
                    ' The cursor has just moved down by the header height; iCount restarts at the
                    ' first list slot for the data cells.
                    iCount = 0

                    'Printausgabe der Tabellenzeilen
                    For Each oCell As DataGridViewCell In oRow.Cells
                        ' A cell whose Value is Nothing prints as an empty cell.
                        If oCell.ColumnIndex <> 20 And oCell.ColumnIndex <> 21 And oCell.ColumnIndex <> 22 And oCell.ColumnIndex <> 23 Then
                            ' With loose typing, iRow Mod 2 converts to Boolean, so odd rows (1,
                            ' 3, 5...) get a light gray background and even rows stay unfilled.
                            If iRow Mod 2 Then
                                e.Graphics.FillRectangle(New SolidBrush(Drawing.Color.LightGray), _
                                    New Rectangle(arrColumnLefts(iCount), iTopMargin, _
                                    arrColumnWidths(iCount), iCellHeight))
                            End If

                            'Druckausgabe der Textinformationen
                            e.Graphics.DrawString(Convert.ToString(oCell.Value), cellFont, _
                                New SolidBrush(oCell.InheritedStyle.ForeColor), _
                                New RectangleF(arrColumnLefts(iCount), iTopMargin, _
                                arrColumnWidths(iCount), iCellHeight), strFormat)

                            'Druckausgabe der Rahmen
                            e.Graphics.DrawRectangle(Pens.Black, _
                                New Rectangle(arrColumnLefts(iCount), iTopMargin, _
                                arrColumnWidths(iCount), iCellHeight))
                            ' Same slot numbering as the header row, so each cell lines up under
                            ' its header box.
                            iCount += 1

                        End If
                    Next
                End If
                ' Only reached for a row that was printed; the break path leaves the loop before
                ' this.
                iRow += 1

                ' Each row advances the cursor by iHeaderHeight and then subtracts this amount.
                ' The row step is iHeaderHeight - 15 for device numbers starting with "A" or "B",
                ' and iHeaderHeight - 25 otherwise. Example: header height 40 gives a step of 25
                ' or 15.
                If ComboBox1.Text.StartsWith("B") Or ComboBox1.Text.StartsWith("A") Then
                    iTopMargin = iTopMargin - 15
                Else
                    iTopMargin = iTopMargin - 25
                End If
            End While
            ' PrintDocument raises PrintPage again while HasMorePages is True; the next call
            ' continues from iRow with the new-page flag set.
            If bMorePagesToPrint = True Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
        Catch exc As Exception
            ' On an error, HasMorePages keeps its default of False for this page, so the print job
            ' ends after the message.
            MessageBox.Show(exc.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
