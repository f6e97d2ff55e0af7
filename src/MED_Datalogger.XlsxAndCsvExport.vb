' Exports the rows shown in the data grid either as a formatted Excel workbook or as a
' comma-separated text file, named after the device and file chosen in the two combo boxes. Both
' handlers refuse to run while the transfer worker is busy. Both share the form-level gefragt flag
' and path field: once a folder is chosen, gefragt is 1 and every later export from either handler
' writes into that folder without asking again. The Excel path copies the grid into a DataTable,
' puts map hyperlinks on columns 24 and 25, inserts the table at row 0, styles and sizes it, and
' then pushes everything down nine rows to make room for a header block before saving. Messages
' and status text follow My.Settings.Sprache, where 0, 1 and 2 give German, English and French.
Imports System.IO
Imports Microsoft
Imports GemBox.Spreadsheet
Imports System.ComponentModel
Partial Public Class MED_Datalogger
    Inherits System.Windows.Forms.Form

    Private Sub ExcelToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExcelToolStripMenuItem.Click
        ' The grid may still be filling while BackgroundWorker1 runs, so the export is refused
        ' rather than writing a partial table.
        If Me.BackgroundWorker1.IsBusy Then
            Select Case My.Settings.Sprache
                Case 0
                    MsgBox("Funktion nicht möglich. Datentransfer aktiv. Mit Abbrechen Datentransfer beenden.")
                Case 1
                    MsgBox("Please cancel datatransfer before export.")
                Case 2
                    MsgBox("Svp annuler le transfert de données avant l'export.")
            End Select

            Exit Sub
        End If
        ' Hides any status message left by an earlier export, so a cancelled run does not still
        ' show the old result.
        Label1.Visible = False


        Dim FolderBrowserDialog1 As New FolderBrowserDialog

        Dim tmp(100) As String
        Dim x As Integer
        x = 0

        Dim delimiter As Char
        delimiter = "."
        ' Only tmp(0), the text before the first dot, is used later; it drops the extension from
        ' the file name.
        For Each word In ComboBox2.Text.Split(delimiter)

            tmp(x) = word
            x = x + 1
        Next
        ' Example: device "A12" and file "log.txt" give "A12-log.xlsx".
        Dim excelFilename As String = ComboBox1.Text & "-" & tmp(0) & ".xlsx"


        SpreadsheetInfo.SetLicense("YOUR-GEMBOX-LICENSE-KEY")
        ' speichern als Datei
        Dim workbook As New ExcelFile
        Dim worksheet As ExcelWorksheet = workbook.Worksheets.Add("Log")
        Dim printOptions As ExcelPrintOptions = worksheet.PrintOptions

        ' Prints in landscape on A4, scaled so all used columns fit across one page.
        printOptions.PrintGridlines = False
        printOptions.PrintHeadings = False
        printOptions.Portrait = False
        printOptions.FitWorksheetWidthToPages = 1
        printOptions.LeftMargin = 0.2
        printOptions.RightMargin = 0.2
        printOptions.BottomMargin = 0.4
        printOptions.FooterMargin = 0.2
        printOptions.PaperType = PaperType.A4


        ' Each cell is stored as its ToString text, so the sheet receives strings rather than
        ' typed numbers.
        Dim dt As New DataTable
        For Each c As DataGridViewColumn In TransparentDataGridView1.Columns
            dt.Columns.Add(c.HeaderText, c.ValueType)

        Next
        For Each r As DataGridViewRow In TransparentDataGridView1.Rows
            dt.Rows.Add()
            Dim gpslink As String = ""
            Dim latitude As String = ""
            For Each cell As DataGridViewCell In r.Cells
                ' Column 24 and column 25 are joined as "first,second" after a map query prefix,
                ' and both cells get that link.
                If cell.ColumnIndex = 24 Or cell.ColumnIndex = 25 Then
                    If cell.ColumnIndex = 24 Then
                        dt.Rows(dt.Rows.Count - 1).Item(cell.ColumnIndex) = cell.Value.ToString

                        latitude = cell.Value.ToString
                        gpslink = "http://www.google.com/maps/?q=" & cell.Value.ToString & ","
                    Else
                        dt.Rows(dt.Rows.Count - 1).Item(cell.ColumnIndex) = cell.Value.ToString
                        gpslink = gpslink & cell.Value.ToString

                        Dim cel As ExcelCell
                        ' Sheet row dt.Rows.Count matches this grid row because the header takes
                        ' row 0 when the table is inserted. For example, the first grid row gives
                        ' a count of 1, so its link lands on sheet row 1, columns Y and Z. The
                        ' links are set before InsertDataTable writes the values into those same
                        ' cells.
                        cel = worksheet.Cells(dt.Rows.Count, cell.ColumnIndex - 1)
                        ' A link is added only when column 24's text does not begin with "N";
                        ' otherwise the cells keep plain text.
                        If latitude(0) <> "N" Then
                            cel.Hyperlink.Location = gpslink
                            cel.Hyperlink.IsExternal = True
                        End If
                        cel = Nothing

                        Dim cel2 As ExcelCell
                        cel2 = worksheet.Cells(dt.Rows.Count, cell.ColumnIndex)

                        Console.WriteLine(latitude)
                        If latitude(0) <> "N" Then
                            cel2.Hyperlink.Location = gpslink
                            cel2.Hyperlink.IsExternal = True
                        End If
                        cel2 = Nothing
                    End If
                Else

                    dt.Rows(dt.Rows.Count - 1).Item(cell.ColumnIndex) = cell.Value.ToString
                End If
            Next
        Next

        ' The wrap style is set on row 0 so the header row written there by InsertDataTable wraps
        ' long captions.
        worksheet.Cells.GetSubrange("A1:Z1").Style.WrapText = True

        worksheet.InsertDataTable(dt, New InsertDataTableOptions With {.ColumnHeaders = True, .StartRow = 0})

        Dim AnzSpalten As Integer
        ' The striping below covers only the columns actually used, so it does not colour the
        ' empty sheet to the right.
        AnzSpalten = worksheet.CalculateMaxUsedColumns


        'Hatch

        ' Even rows, including the header row, are light blue and odd rows are white.
        For row As Integer = 0 To worksheet.Rows.Count - 1
            For column As Integer = 0 To AnzSpalten - 1
                ' The header is row 0, so it takes the blue fill, and the first data row is white.
                If row Mod 2 = 0 Then
                    worksheet.Cells(row, column).Style.FillPattern.SetSolid(Color.LightBlue)
                Else
                    worksheet.Cells(row, column).Style.FillPattern.SetSolid(Color.White)
                End If
                worksheet.Cells(row, column).Style.Borders.SetBorders(MultipleBorders.Outside Or MultipleBorders.Inside, SpreadsheetColor.FromName(ColorName.Gray), LineStyle.Thin)

            Next
        Next
        ' Column Sizes
        worksheet.Columns("A").SetWidth(8, LengthUnit.Millimeter)
        worksheet.Columns("B").SetWidth(8, LengthUnit.Millimeter)
        worksheet.Columns("C").SetWidth(10, LengthUnit.Millimeter)
        worksheet.Columns("D").SetWidth(10, LengthUnit.Millimeter)
        worksheet.Columns("E").SetWidth(16, LengthUnit.Millimeter)
        worksheet.Columns("F").SetWidth(16, LengthUnit.Millimeter)
        worksheet.Columns("G").SetWidth(14, LengthUnit.Millimeter)
        worksheet.Columns("H").SetWidth(14, LengthUnit.Millimeter)
        worksheet.Columns("I").SetWidth(8, LengthUnit.Millimeter)
        worksheet.Columns("J").SetWidth(11, LengthUnit.Millimeter)
        worksheet.Columns("K").SetWidth(16, LengthUnit.Millimeter)
        worksheet.Columns("L").SetWidth(16, LengthUnit.Millimeter)
        worksheet.Columns("M").SetWidth(10, LengthUnit.Millimeter)
        worksheet.Columns("N").SetWidth(10, LengthUnit.Millimeter)
        worksheet.Columns("O").SetWidth(10, LengthUnit.Millimeter)
        worksheet.Columns("P").SetWidth(15, LengthUnit.Millimeter)
        worksheet.Columns("Q").SetWidth(9, LengthUnit.Millimeter)
        worksheet.Columns("R").SetWidth(8, LengthUnit.Millimeter)
        worksheet.Columns("S").SetWidth(24, LengthUnit.Millimeter)
        worksheet.Columns("T").SetWidth(24, LengthUnit.Millimeter)
        ' A width of zero hides columns U to X in the sheet while keeping their data.
        worksheet.Columns("U").SetWidth(0, LengthUnit.Millimeter)
        worksheet.Columns("V").SetWidth(0, LengthUnit.Millimeter)
        worksheet.Columns("W").SetWidth(0, LengthUnit.Millimeter)
        worksheet.Columns("X").SetWidth(0, LengthUnit.Millimeter)

        ' Uses the first character of the device text: for devices starting with "M" or "V", the
        ' two link columns Y and Z are hidden as well.
        If ComboBox1.Text(0) = "M" Or ComboBox1.Text(0) = "V" Then
            worksheet.Columns("Y").SetWidth(0, LengthUnit.Millimeter)
            worksheet.Columns("Z").SetWidth(0, LengthUnit.Millimeter)

        Else
            worksheet.Columns("Y").SetWidth(13, LengthUnit.Millimeter)
            worksheet.Columns("Z").SetWidth(13, LengthUnit.Millimeter)
        End If

        ' Logo
        Try
            ' Any failure to add the logo is swallowed, so a missing or invalid logo setting never
            ' stops the export.
            worksheet.Pictures.Add(My.Settings.Logo, 0, 0, 150, 88, LengthUnit.Pixel)
        Catch ex As Exception
        End Try

        'Footer

        Select Case My.Settings.Sprache
            Case 0
                ' The page number and page count are fields that are filled in when the sheet is
                ' printed, not fixed text.
                worksheet.HeadersFooters.FirstPage.Footer.RightSection.Append("Seite ").Append(HeaderFooterFieldType.PageNumber).Append(" von ").Append(HeaderFooterFieldType.NumberOfPages)
            Case 1
                worksheet.HeadersFooters.FirstPage.Footer.RightSection.Append("Page ").Append(HeaderFooterFieldType.PageNumber).Append(" from ").Append(HeaderFooterFieldType.NumberOfPages)
            Case 2
                worksheet.HeadersFooters.FirstPage.Footer.RightSection.Append("Page ").Append(HeaderFooterFieldType.PageNumber).Append(" de ").Append(HeaderFooterFieldType.NumberOfPages)
        End Select

        worksheet.HeadersFooters.FirstPage.Footer.LeftSection.Append(Date.Now.ToString)

        ' The first-page footer built above is reused for all other pages.
        worksheet.HeadersFooters.DefaultPage.Footer = worksheet.HeadersFooters.FirstPage.Footer
        ' Inserting nine empty rows at the top moves the header to row 9 and the data to row 10
        ' onward. This frees rows 0 to 8 for the title block.
        For z As Integer = 0 To 8

            worksheet.Rows.InsertEmpty(0)

        Next

        ' Lines Kopf1 to Kopf5 go into rows 0 to 4 of column D.
        worksheet.Cells(0, 3).Value = My.Settings.Kopf1
        worksheet.Cells(1, 3).Value = My.Settings.Kopf2
        worksheet.Cells(2, 3).Value = My.Settings.Kopf3
        worksheet.Cells(3, 3).Value = My.Settings.Kopf4
        worksheet.Cells(4, 3).Value = My.Settings.Kopf5

        Select Case My.Settings.Sprache
            Case 0
                worksheet.Cells(6, 0).Value = ("Geräte-Nr.: " & ComboBox1.Text & ", Dateiname: " & ComboBox2.Text)
            Case 1
                worksheet.Cells(6, 0).Value = ("Tool: " & ComboBox1.Text & ", File: " & ComboBox2.Text)
            Case 2
                worksheet.Cells(6, 0).Value = ("Outil: " & ComboBox1.Text & ", Fichier: " & ComboBox2.Text)
        End Select
        worksheet.Cells(7, 0).Value = RichTextBox2.Text

        ' Repeats four rows, 6 to 9, on every printed page: the device line, the note text, a
        ' blank row and the column headers.
        worksheet.NamedRanges.SetPrintTitles(worksheet.Rows(6), 4)

        ' The autofilter starts at row 9, where the header row moved after the nine inserted rows.
        worksheet.Cells.GetSubrangeAbsolute(9, 0, worksheet.Rows.Count, 30).Filter().Apply()
        Dim Exportpfad As String

        ' The folder dialog appears only on the first export. Cancelling it leaves without saving
        ' or changing the status label.
        If gefragt = 0 Then
            If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
                path = FolderBrowserDialog1.SelectedPath
                gefragt = 1
            Else
                Exit Sub
            End If
        Else
            Exportpfad = path
        End If

        If gefragt = 1 Then
            ' Always built from the stored path, whether it was just chosen or kept from an
            ' earlier export.
            Exportpfad = path & "\" & excelFilename

            Console.WriteLine(Exportpfad)
            workbook.Save(Exportpfad)

            Select Case My.Settings.Sprache
                Case 0
                    Label1.Text = "Export Erfolgreich"
                Case 1
                    Label1.Text = "Export successful"
                Case 2
                    Label1.Text = "Export réussi"
            End Select
            Label1.Visible = True
            ' Update repaints the label at once, instead of waiting for the next message-loop
            ' pass.
            Label1.Update()
        Else
            Select Case My.Settings.Sprache
                Case 0
                    Label1.Text = "Export Abgebrochen"
                Case 1
                    Label1.Text = "Export abort"
                Case 2
                    Label1.Text = "Echec de l'export"
            End Select
            Label1.Visible = True
            Label1.Update()
        End If
    End Sub


    Private Sub ExcelcsvToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExcelcsvToolStripMenuItem.Click

        ' Same busy check as the Excel export, for the same reason.
        If Me.BackgroundWorker1.IsBusy Then
            Select Case My.Settings.Sprache
                Case 0
                    MsgBox("Funktion nicht möglich. Datentransfer aktiv. Mit Abbrechen Datentransfer beenden.")
                Case 1
                    MsgBox("Please cancel datatransfer before export.")
                Case 2
                    MsgBox("Svp annuler le transfert de données avant l'export.")
            End Select

            Exit Sub
        End If
        Label1.Visible = False

        Dim zeile As String = String.Empty
        ' The first line holds the device and file names joined by " - ", and the second line
        ' holds the note text.
        zeile = zeile & ComboBox1.Text & " - " & ComboBox2.Text
        zeile = zeile & vbNewLine
        zeile = zeile & RichTextBox2.Text
        zeile = zeile & vbNewLine
        ' Every header, including the last, is followed by a comma, so each line ends with a
        ' trailing separator.
        For Each c As DataGridViewColumn In TransparentDataGridView1.Columns

            zeile = zeile & c.HeaderText & ","

        Next
        zeile = zeile & vbNewLine
        For Each r As DataGridViewRow In TransparentDataGridView1.Rows
            For Each cell As DataGridViewCell In r.Cells
                ' Commas inside a value are turned into semicolons, so they do not split one cell
                ' into two fields.
                zeile = zeile & cell.Value.ToString.Replace(",", ";") & ","
            Next

            zeile = zeile & vbNewLine
        Next


        Dim FolderBrowserDialog1 As New FolderBrowserDialog

        Dim tmp(100) As String
        Dim x As Integer
        x = 0

        Dim delimiter As Char
        delimiter = "."
        For Each word In ComboBox2.Text.Split(delimiter)

            tmp(x) = word
            x = x + 1
        Next


        ' Named like the workbook but with ".csv", for example "A12-log.csv".
        Dim csvfilename As String = ComboBox1.Text & "-" & tmp(0) & ".csv"
        Dim Exportpfad As String

        ' Shares gefragt and path with the Excel export, so choosing a folder in either handler
        ' sets it for both.
        If gefragt = 0 Then
            If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
                gefragt = 1
                path = FolderBrowserDialog1.SelectedPath
            Else
                Exit Sub
            End If
        Else
            Exportpfad = path
        End If

        If gefragt = 1 Then

            ' The whole file is built in memory in zeile and written in one call, replacing any
            ' file of the same name.
            File.WriteAllText(path & "\" & csvfilename, zeile)

            Select Case My.Settings.Sprache
                Case 0
                    Label1.Text = "Export Erfolgreich"
                Case 1
                    Label1.Text = "Export successful"
                Case 2
                    Label1.Text = "Export réussi"
            End Select
            Label1.Visible = True
            Label1.Update()
        Else
            Select Case My.Settings.Sprache
                Case 0
                    Label1.Text = "Export Abgebrochen"
                Case 1
                    Label1.Text = "Export abort"
                Case 2
                    Label1.Text = "Echec de l'export"
            End Select
            Label1.Visible = True
            Label1.Update()
        End If

    End Sub
End Class
