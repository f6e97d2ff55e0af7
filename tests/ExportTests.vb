Imports System.Reflection
Imports System.Text.RegularExpressions
Imports ClosedXML.Excel
Imports GemBox.Spreadsheet
Imports UglyToad.PdfPig

''' <summary>
''' Print, the .csv, .xlsx and .pdf exports and the map link, on logs shown in the grid.
''' </summary>
Public Class ExportTests

    ''' <summary>
    ''' Latitude text of a record without a position fix; the xlsx test reads it back unchanged,
    ''' trailing spaces included, and the double-click test expects no map to open for a cell in its
    ''' row.
    ''' </summary>
    Private Const NoFix As String = "NO DATA      "

    ''' <summary>
    ''' Starts the program on an M tool with two logs and a B tool whose second record has no
    ''' position, and shows the log given.
    ''' </summary>
    Private Shared Function Shown(tool As String, log As String, Optional records As Integer = 2) As Ui
        Dim ui As New Ui()
        ' LOG1.LOG gets one row per number from 1 to records, so the print test's 80 fills several
        ' pages while the default gives two rows; LOG2.LOG gets a single row so the all-in exports
        ' always have a second log to write.
        ui.Store("M123456", "LOG1.LOG", "Prüfung Halle 1", "satz", Enumerable.Range(1, records).Select(AddressOf DatabaseTests.SatzRow).ToArray())
        ui.Store("M123456", "LOG2.LOG", "Prüfung Halle 2", "satz", DatabaseTests.SatzRow(1))
        ' Record 2 carries NoFix as latitude, so this log holds one record with a position and one
        ' without, the two cases the xlsx and double-click tests compare.
        ui.Store("B123456", "LOG1.LOG", "Baustelle", "satzmad", MadRow(1, "48.137154"), MadRow(2, NoFix))
        ' The rows are stored first and the program restarted afterwards, the same order the start
        ' test uses before it expects stored tools in the tool list.
        ui.Restart()
        ui.Pick(tool, log)
        Return ui
    End Function

    ''' <summary>
    ''' Builds 26 fields, so latitude lands in the 25th, column Y of the xlsx sheet, and the fixed
    ''' longitude in the 26th, column Z, where the map link is expected; n only goes into the
    ''' seconds digit of the time, giving distinct times for small n.
    ''' </summary>
    Private Shared Function MadRow(n As Integer, latitude As String) As String()
        Return {n, n, "15.12.2026", "10:00:0" & n, "i.O.", "R", 100 + n, 100, "Nm", 30, 31, 100, 90, 110, "Nm", "5", "Max", "Prüf.", 31, "1.20", "14.50", "30", "31", "32", latitude, "11.576124"}.Select(Function(v) v.ToString()).ToArray()
    End Function

    ''' <summary>
    ''' Runs an export handler and chooses the folder in the dialog it opens.
    ''' </summary>
    Private Shared Function Export(ui As Ui, menu As ToolStripMenuItem) As String
        Dim folder = Path.Combine(ui.Folder, "export")
        ' The folder must exist before the dialog is answered, and the assertions then list and
        ' read files from it.
        Directory.CreateDirectory(folder)
        Dim pressed = Ui.Begin(Sub() menu.PerformClick())
        Ui.ChooseFolder(folder)
        ' Begin, ChooseFolder and Finish must run in this order: the handler's folder dialog is
        ' answered between starting the click and waiting on it.
        Ui.Finish(pressed)
        Return folder
    End Function

    <Fact>
    Public Sub CsvHoldsTheToolAndFileTheRemarkTheHeadersAndTheRecords()
        Using ui = Shown("M123456", "LOG1.LOG")
            Dim folder = Export(ui, ui.Form.ExcelcsvToolStripMenuItem)
            Dim lines = File.ReadAllLines(Path.Combine(folder, "M123456-LOG1.csv"))
            Assert.Equal({"M123456 - LOG1.LOG", "Prüfung Halle 1"}, lines.Take(2))
            Assert.StartsWith("Lfd.Nr.,Vorgangsnr.,Datum,Uhrzeit,", lines(2))
            ' Tool line, remark, header row and two records make the five lines.
            Assert.Equal(5, lines.Length)
            ' Index 4 is the second record, after the two title lines and the header row.
            Assert.StartsWith("2,2,15.12.2026,10:00:02,i.O.,R,", lines(4))
            Assert.Equal("Export Erfolgreich", ui.Form.Label1.Text)
        End Using
    End Sub

    <Fact>
    Public Sub AllInCsvWritesEveryLogOfTheToolIntoTheFolderAskedForOnce()
        Using ui = Shown("M123456", "LOG1.LOG")
            Dim folder = Export(ui, ui.Form.AlleIncsvToolStripMenuItem)
            ' Export answers a single folder dialog, so both logs landing in that one folder shows
            ' the tool's logs are written after one folder choice; names follow tool-logname
            ' without the .LOG extension.
            Assert.Equal({"M123456-LOG1.csv", "M123456-LOG2.csv"}, Directory.GetFiles(folder).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
            ' Each file starts with its own log's tool line, not the log shown in the grid.
            Assert.Equal("M123456 - LOG2.LOG", File.ReadLines(Path.Combine(folder, "M123456-LOG2.csv")).First())
        End Using
    End Sub

    <Fact>
    Public Sub XlsxHoldsTheLetterheadTheLogAndMapLinksForPositions()
        ' Without a key the export throws and writes nothing, as the license test shows, so every
        ' test that exports xlsx or pdf sets the key first and does not depend on test order.
        SpreadsheetInfo.SetLicense("FREE-LIMITED-KEY")
        Using ui = Shown("B123456", "LOG1.LOG")
            Dim folder = Export(ui, ui.Form.ExcelToolStripMenuItem)
            Using book As New XLWorkbook(Path.Combine(folder, "B123456-LOG1.xlsx"))
                Dim sheet = book.Worksheet("Log")
                ' The letterhead fills the top rows; the tool line is row 7, the remark row 8 and
                ' the headers row 10, so record n sits on row 10 + n.
                Assert.Equal("Beispielwerk Werkzeuge GmbH & Co. KG", sheet.Cell("D1").GetString())
                Assert.Equal("Tel.: +49 00000 / 000-0", sheet.Cell("D5").GetString())
                Assert.Equal("Geräte-Nr.: B123456, Dateiname: LOG1.LOG", sheet.Cell("A7").GetString())
                Assert.Equal("Baustelle", sheet.Cell("A8").GetString())
                Assert.Equal("Lfd.Nr.", sheet.Cell("A10").GetString())
                Assert.Equal("Breite (GPS)", sheet.Cell("Y10").GetString())
                Assert.Equal("48.137154", sheet.Cell("Y11").GetString())
                ' Record 1 has a fix, so its longitude cell in Z11 carries a link built from both
                ' coordinates.
                Assert.Equal("http://www.google.com/maps/?q=48.137154,11.576124", sheet.Cell("Z11").GetHyperlink().ExternalAddress.ToString())
                Assert.Equal(NoFix, sheet.Cell("Y12").GetString())
                ' Record 2's latitude is NoFix, so row 12 gets no link.
                Assert.False(sheet.Cell("Y12").HasHyperlink)
                ' Column U holds the 21st field, 14.50 in MadRow.
                Assert.True(sheet.Column("U").IsHidden)
                ' Rows 7 to 10, tool line through headers, repeat at the top of each printed page.
                Assert.Equal(7, sheet.PageSetup.FirstRowToRepeatAtTop)
                Assert.Equal(10, sheet.PageSetup.LastRowToRepeatAtTop)
                Assert.True(sheet.AutoFilter.IsEnabled)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AllInXlsxWritesEveryLogOfTheTool()
        SpreadsheetInfo.SetLicense("FREE-LIMITED-KEY")
        Using ui = Shown("M123456", "LOG1.LOG")
            Dim folder = Export(ui, ui.Form.AlleInxlsxToolStripMenuItem)
            Assert.Equal({"M123456-LOG1.xlsx", "M123456-LOG2.xlsx"}, Directory.GetFiles(folder).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
        End Using
    End Sub

    Private Shared Function PdfText(file As String) As String
        Using document = PdfDocument.Open(file)
            ' Pages are joined by line feeds and words by single spaces, so a Contains check can
            ' span adjacent words on one page, as "10:00:02 i.O." does.
            Return String.Join(vbLf, document.GetPages().Select(Function(p) String.Join(" ", p.GetWords().Select(Function(w) w.Text))))
        End Using
    End Function

    <Fact>
    Public Sub PdfHoldsTheLetterheadTheLogAndItsRecords()
        SpreadsheetInfo.SetLicense("FREE-LIMITED-KEY")
        Using ui = Shown("M123456", "LOG1.LOG")
            Dim folder = Export(ui, ui.Form.PdfToolStripMenuItem)
            Dim text = PdfText(Path.Combine(folder, "M123456-LOG1.pdf"))
            Assert.Contains("Musterstraße 1", text)
            Assert.Contains("Geräte-Nr.: M123456, Dateiname: LOG1.LOG", text)
            Assert.Contains("Prüfung Halle 1", text)
            Assert.Contains("Drehwinkel", text)
            ' The unit is checked as its own word to show the degree sign survives into the PDF
            ' text.
            Assert.Contains("(°)", text)
            ' Record 2's time followed by its status shows a record row, not just the header.
            Assert.Contains("10:00:02 i.O.", text)
        End Using
    End Sub

    <Fact>
    Public Sub AllInPdfWritesEveryLogOfTheTool()
        SpreadsheetInfo.SetLicense("FREE-LIMITED-KEY")
        Using ui = Shown("M123456", "LOG1.LOG")
            Dim folder = Export(ui, ui.Form.AlleInpdfToolStripMenuItem)
            Assert.Equal({"M123456-LOG1.pdf", "M123456-LOG2.pdf"}, Directory.GetFiles(folder).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
            ' The second file holds LOG2's own remark, not a copy of the log shown.
            Assert.Contains("Prüfung Halle 2", PdfText(Path.Combine(folder, "M123456-LOG2.pdf")))
        End Using
    End Sub

    <Fact>
    Public Sub WithTheProgramsOwnKeyTheExportWritesNothingAndSaysWhy()
        ' LicenseKey is non-public and static, so it is reached by reflection.
        Dim key = GetType(SpreadsheetInfo).GetProperty("LicenseKey", BindingFlags.NonPublic Or BindingFlags.Static)
        ' Clearing it drops the key the other tests set, leaving only whatever key the program
        ' itself sets in force during the export.
        key.SetValue(Nothing, Nothing)
        Try
            Using ui = Shown("M123456", "LOG1.LOG")
                Dim folder = Path.Combine(ui.Folder, "export")
                Directory.CreateDirectory(folder)
                Dim pressed = Ui.Begin(Sub() ui.Form.ExcelToolStripMenuItem.PerformClick())
                Ui.ChooseFolder(folder)
                ' The refusal surfaces when the click is awaited, wrapped; GetBaseException takes
                ' the innermost exception, which must be the license refusal.
                Dim refused = Assert.ThrowsAny(Of Exception)(Sub() Ui.Finish(pressed)).GetBaseException()
                Assert.IsType(Of ComponentModel.LicenseException)(refused)
                Assert.Contains("no valid license key", refused.Message)
                ' The refusal comes before any file is created.
                Assert.Empty(Directory.GetFiles(folder))
            End Using
        Finally
            ' Runs even when an assertion fails, so later tests in the same process can export
            ' again.
            key.SetValue(Nothing, Nothing)
            SpreadsheetInfo.SetLicense("FREE-LIMITED-KEY")
        End Try
    End Sub

    ''' <summary>
    ''' Prints the log shown with the print dialog confirmed and reads back, page by page, what
    ''' the PDF printer wrote to ~/PDF, after checking that every page is landscape and every word
    ''' lies within its page.
    ''' </summary>
    Private Shared Function Print(ui As Ui) As String()
        Dim printed = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        Directory.CreateDirectory(printed)
        ' Files present before printing are kept aside so the new PDF is found with Except.
        Dim before = Directory.GetFiles(printed)
        Dim pressed = Ui.Begin(Sub() ui.Form.DruckenToolStripMenuItem.PerformClick())
        Ui.Press("OK", shows:="Print")
        Ui.Finish(pressed)
        Dim pdf As String = Nothing
        ' A file with length above zero may still be growing, hence the fixed wait after it.
        Ui.WaitFor(Function()
                       pdf = Directory.GetFiles(printed, "*.pdf").Except(before).FirstOrDefault()
                       Return pdf IsNot Nothing AndAlso New FileInfo(pdf).Length > 0
                   End Function, 60)
        Threading.Thread.Sleep(1000)
        ' With "-" as output, pdftotext writes the text to standard output, which is read to the
        ' end.
        Dim read = Function(options As String) Process.Start(New ProcessStartInfo("pdftotext", options & " """ & pdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True}).StandardOutput.ReadToEnd()
        ' Invariant culture, because pdftotext always writes "." as the decimal point whatever the
        ' machine's regional settings.
        Dim number = Function(m As Match, group As Integer) Double.Parse(m.Groups(group).Value, Globalization.CultureInfo.InvariantCulture)
        ' The -bbox output opens each page with "<page "; Skip(1) drops the text before the first
        ' page.
        Dim boxes = Regex.Split(read("-bbox"), "<page ").Skip(1).ToArray()
        For Each page In boxes
            Dim size = Regex.Match(page, "width=""([-.\d]+)"" height=""([-.\d]+)""")
            Assert.True(number(size, 1) > number(size, 2), "a page is not landscape")
            For Each word As Match In Regex.Matches(page, "xMin=""([-.\d]+)"" yMin=""([-.\d]+)"" xMax=""([-.\d]+)"" yMax=""([-.\d]+)"">([^<]*)<")
                ' A word counts as on its page only if its box lies within 0 to width and 0 to
                ' height.
                Assert.True(number(word, 1) >= 0 AndAlso number(word, 2) >= 0 AndAlso number(word, 3) <= number(size, 1) AndAlso number(word, 4) <= number(size, 2), word.Groups(5).Value & " lies off its page")
            Next
        Next
        ' pdftotext ends every page with a form feed, so splitting gives one empty piece past the
        ' last page, which Take drops.
        Return read("-layout").Split(ChrW(12)).Take(boxes.Length).ToArray()
    End Function

    <Fact>
    Public Sub PrintPutsTheLetterheadTheLogAndEveryRecordOnPages()
        Using ui = Shown("M123456", "LOG1.LOG", records:=80)
            Dim pages = Print(ui)
            Assert.Contains("Beispielwerk Werkzeuge GmbH & Co. KG", pages(0))
            Assert.Contains("Drehmoment Ist", pages(0))
            For n = 0 To pages.Length - 1
                Assert.Contains(": M123456, Dateiname: LOG1.LOG", pages(n))
                ' Each page carries today's date in the long date format, so the check uses the
                ' machine's culture and today's date.
                Assert.Contains(Date.Now.ToLongDateString(), pages(n))
                Assert.Contains("Seite " & (n + 1), pages(n))
            Next
            For record = 1 To 80
                ' The trailing space means a time is found only where it ends, not as the start of
                ' a longer time; joining the pages finds each record whatever page it falls on.
                Assert.Contains("10:00:0" & record & " ", String.Join("", pages))
            Next

            ' Sprache 1 gives English texts and 2 French ones, each checked on page 1 with the B
            ' tool's log.
            For Each language In {Tuple.Create(1, "Tool: B123456, File: LOG1.LOG", "Actual Torque"), Tuple.Create(2, "Outil: B123456,Fichier: LOG1.LOG", "Couple actuel")}
                ' The language is set before Restart, matching the start test, where the saved
                ' language shows after start.
                Ui.Settings.Sprache = language.Item1
                ui.Restart()
                ui.Pick("B123456", "LOG1.LOG")
                pages = Print(ui)
                Assert.Contains(language.Item2, pages(0))
                Assert.Contains(language.Item3, pages(0))
                Assert.Contains("Page 1", pages(0))
                Assert.Contains("10:00:02", pages(0))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub DoubleClickingAPositionOpensTheMapUnlessThereIsNoFix()
        Using ui = Shown("B123456", "LOG1.LOG")
            ' The stub iexplore.exe is put in ui.Folder; afterwards iexplore.txt there must hold
            ' the one map link that was opened.
            File.Copy(Path.Combine(ToolStandIn.Root, "stubs", "iexplore", "bin", "Debug", "net48", "iexplore.exe"), Path.Combine(ui.Folder, "iexplore.exe"))
            Dim opened = Path.Combine(ui.Folder, "iexplore.txt")
            ' OnCellDoubleClick is protected, so it is invoked by reflection to raise the
            ' double-click with no mouse.
            Dim doubleClick = GetType(DataGridView).GetMethod("OnCellDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance)
            ' Column 25 of row 1 is record 2's longitude, whose latitude is NoFix; column 24 of
            ' row 0 is record 1's latitude, which has a fix. Only the second may open the map, so
            ' the file must hold exactly one line.
            For Each cell In {Tuple.Create(25, 1), Tuple.Create(24, 0)}
                ui.Run(Sub()
                           Dim grid = ui.Form.TransparentDataGridView1
                           ' The current cell is set first, so the handler sees the same cell as
                           ' the event.
                           grid.CurrentCell = grid(cell.Item1, cell.Item2)
                           doubleClick.Invoke(grid, {New DataGridViewCellEventArgs(cell.Item1, cell.Item2)})
                       End Sub)
            Next
            Ui.WaitFor(Function() File.Exists(opened))
            ' Leaves time for a second, unwanted launch to show up before the file is read.
            Threading.Thread.Sleep(1000)
            Assert.Equal({"http://www.google.com/maps/?q=48.137154,11.576124"}, File.ReadAllLines(opened))
        End Using
    End Sub

End Class
