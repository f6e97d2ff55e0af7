' Stand-in for GemBox.Spreadsheet's ExcelFile: holds the sheets and saves them, as .xlsx through
' ClosedXML or, for a .pdf path, as a plain PDF through PdfPig.
Imports System.ComponentModel
Imports System.IO
Imports ClosedXML.Excel
Imports UglyToad.PdfPig.Content
Imports UglyToad.PdfPig.Core
Imports UglyToad.PdfPig.Writer

Public Class ExcelFile

    Private Const PdfFont As String = "/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf"

    Public ReadOnly Property Worksheets As New ExcelWorksheetCollection

    Public Sub Save(path As String)
        ' This stub accepts only SpreadsheetInfo.FreeKey and throws a LicenseException for any
        ' other key, whereas GemBox also accepts a purchased serial key.
        If SpreadsheetInfo.LicenseKey <> SpreadsheetInfo.FreeKey Then
            Throw New LicenseException(GetType(ExcelFile), Me, "GemBox.Spreadsheet: no valid license key is set; the file '" & path & "' was not written.")
        End If
        For Each sheet As ExcelWorksheet In Worksheets
            If sheet.Rows.Count > SpreadsheetInfo.FreeRowLimit Then
                Throw New FreeLimitReachedException("GemBox.Spreadsheet: the free key allows " & SpreadsheetInfo.FreeRowLimit & " rows a sheet; '" & sheet.Name & "' has " & sheet.Rows.Count & ".")
            End If
        Next
        If IO.Path.GetExtension(path).ToLowerInvariant() = ".pdf" Then
            SavePdf(path)
        Else
            SaveXlsx(path)
        End If
    End Sub

    Private Sub SaveXlsx(path As String)
        Using book As New XLWorkbook()
            For Each sheet As ExcelWorksheet In Worksheets
                Dim ws As IXLWorksheet = book.Worksheets.Add(sheet.Name)
                For r As Integer = 0 To sheet.Rows.Count - 1
                    For Each entry In sheet.RowCells(r)
                        Dim source As ExcelCell = entry.Value
                        Dim target As IXLCell = ws.Cell(r + 1, entry.Key + 1)
                        If source.Value IsNot Nothing Then target.Value = source.Value
                        If source.Hyperlink.Location IsNot Nothing Then
                            target.Hyperlink = If(source.Hyperlink.IsExternal, New XLHyperlink(New Uri(source.Hyperlink.Location)), New XLHyperlink(source.Hyperlink.Location))
                        End If
                        target.Style.Alignment.WrapText = source.Style.WrapText
                        If source.Style.FillPattern.Color.HasValue Then
                            target.Style.Fill.BackgroundColor = XLColor.FromColor(source.Style.FillPattern.Color.Value)
                        End If
                        If source.Style.Borders.Color.HasValue Then
                            ' Every cell with a border colour gets only a thin outside border in
                            ' this stub, whatever line style or inside borders were requested,
                            ' while GemBox applies the requested style and borders.
                            target.Style.Border.OutsideBorder = XLBorderStyleValues.Thin
                            target.Style.Border.OutsideBorderColor = XLColor.FromColor(source.Style.Borders.Color.Value)
                        End If
                    Next
                Next
                For Each width In sheet.ColumnWidths
                    If width.Value = 0 Then
                        ws.Column(width.Key + 1).Hide()
                    Else
                        ws.Column(width.Key + 1).Width = width.Value
                    End If
                Next
                For Each picture In sheet.Pictures
                    ws.AddPicture(picture.Path).MoveTo(picture.Left, picture.Top).WithSize(picture.Width, picture.Height)
                Next
                With sheet.PrintOptions
                    ws.PageSetup.PageOrientation = If(.Portrait, XLPageOrientation.Portrait, XLPageOrientation.Landscape)
                    ' The paper size is always A4 here, whatever PaperType was set, while GemBox
                    ' writes the chosen PaperType.
                    ws.PageSetup.PaperSize = XLPaperSize.A4Paper
                    ws.PageSetup.ShowGridlines = .PrintGridlines
                    ws.PageSetup.ShowRowAndColumnHeadings = .PrintHeadings
                    If .FitWorksheetWidthToPages > 0 Then ws.PageSetup.FitToPages(.FitWorksheetWidthToPages, 0)
                    ws.PageSetup.Margins.Left = .LeftMargin
                    ws.PageSetup.Margins.Right = .RightMargin
                    ws.PageSetup.Margins.Bottom = .BottomMargin
                    ws.PageSetup.Margins.Footer = .FooterMargin
                End With
                AddFooter(ws, sheet.HeadersFooters.DefaultPage.Footer, XLHFOccurrence.AllPages)
                If sheet.HeadersFooters.FirstPage.Footer IsNot sheet.HeadersFooters.DefaultPage.Footer Then
                    AddFooter(ws, sheet.HeadersFooters.FirstPage.Footer, XLHFOccurrence.FirstPage)
                End If
                If sheet.NamedRanges.PrintTitleCount > 0 Then
                    ws.PageSetup.SetRowsToRepeatAtTop(sheet.NamedRanges.PrintTitleRow + 1, sheet.NamedRanges.PrintTitleRow + sheet.NamedRanges.PrintTitleCount)
                End If
                If sheet.AutoFilter IsNot Nothing Then
                    With sheet.AutoFilter
                        ws.Range(.FirstRow + 1, .FirstColumn + 1, .LastRow + 1, .LastColumn + 1).SetAutoFilter()
                    End With
                End If
            Next
            book.SaveAs(path)
        End Using
    End Sub

    ''' <summary>
    ''' A column's width in points; one character of width is about 5.25 points.
    ''' </summary>
    Private Shared Function ColumnWidth(sheet As ExcelWorksheet, column As Integer) As Double
        Return If(sheet.ColumnWidths.ContainsKey(column), sheet.ColumnWidths(column), ExcelColumn.DefaultWidth) * 5.25
    End Function

    ''' <summary>
    ''' Breaks text at spaces into lines that fit the width, a character taken as 0.55 of the
    ''' font size; a word longer than a line stays whole.
    ''' </summary>
    Private Shared Function Wrap(text As String, width As Double, fontSize As Double) As String()
        Dim perLine As Integer = Math.Max(1, CInt(Math.Floor(width / (0.55 * fontSize))))
        Dim lines As New List(Of String)
        For Each word In text.Split(" "c)
            If lines.Count > 0 AndAlso lines.Last().Length + 1 + word.Length <= perLine Then
                lines(lines.Count - 1) &= " " & word
            Else
                lines.Add(word)
            End If
        Next
        Return lines.ToArray()
    End Function

    Private Shared Sub AddFooter(ws As IXLWorksheet, footer As HeaderFooter, occurrence As XLHFOccurrence)
        AddSection(ws.PageSetup.Footer.Left, footer.LeftSection, occurrence)
        AddSection(ws.PageSetup.Footer.Right, footer.RightSection, occurrence)
    End Sub

    Private Shared Sub AddSection(target As IXLHFItem, section As HeaderFooterSection, occurrence As XLHFOccurrence)
        For Each part As Object In section.Parts
            If TypeOf part Is HeaderFooterFieldType Then
                target.AddText(If(CType(part, HeaderFooterFieldType) = HeaderFooterFieldType.PageNumber, XLHFPredefinedText.PageNumber, XLHFPredefinedText.NumberOfPages), occurrence)
            Else
                target.AddText(CStr(part), occurrence)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes the cell values in their rows and columns on landscape or portrait A4 pages, page
    ''' after page, scaled to one page wide; hidden (zero-width) columns are left out.
    ''' </summary>
    Private Sub SavePdf(path As String)
        ' The PDF from this stub carries only cell text, dropping fills, borders, pictures,
        ' hyperlinks, footers and repeated print titles, all of which GemBox renders.
        Dim builder As New PdfDocumentBuilder()
        Dim font = builder.AddTrueTypeFont(File.ReadAllBytes(PdfFont))
        For Each sheet As ExcelWorksheet In Worksheets
            Dim portrait As Boolean = sheet.PrintOptions.Portrait
            Dim pageWidth As Double = If(portrait, 595, 842)
            Dim pageHeight As Double = If(portrait, 842, 595)
            Dim left As Double = sheet.PrintOptions.LeftMargin * 72
            Dim usable As Double = pageWidth - left - sheet.PrintOptions.RightMargin * 72
            Dim lastColumn As Integer = Math.Max(sheet.CalculateMaxUsedColumns(), sheet.ColumnWidths.Keys.DefaultIfEmpty(-1).Max() + 1) - 1
            Dim columnLefts As New Dictionary(Of Integer, Double)
            Dim x As Double = 0
            For c As Integer = 0 To lastColumn
                Dim width As Double = ColumnWidth(sheet, c)
                If width > 0 Then
                    columnLefts(c) = x
                    x += width
                End If
            Next
            Dim scale As Double = If(x > usable And sheet.PrintOptions.FitWorksheetWidthToPages > 0, usable / x, 1)
            Dim fontSize As Double = 8 * scale
            Dim lineHeight As Double = fontSize * 1.5
            Dim top As Double = pageHeight - 0.75 * 72
            Dim bottom As Double = sheet.PrintOptions.BottomMargin * 72
            Dim page As PdfPageBuilder = Nothing
            Dim y As Double = bottom
            For r As Integer = 0 To sheet.Rows.Count - 1
                ' Text of cells that wrap is broken into lines of the column's width.
                Dim cells = sheet.RowCells(r).Where(Function(entry) entry.Value.Value IsNot Nothing AndAlso columnLefts.ContainsKey(entry.Key)).Select(Function(entry) Tuple.Create(entry.Key, If(entry.Value.Style.WrapText, Wrap(entry.Value.Value.ToString(), ColumnWidth(sheet, entry.Key) * scale, fontSize), {entry.Value.Value.ToString()}))).ToList()
                Dim height As Double = lineHeight * Math.Max(1, cells.Select(Function(cell) cell.Item2.Length).DefaultIfEmpty(1).Max())
                If page Is Nothing OrElse y - height < bottom Then
                    page = builder.AddPage(PageSize.A4, portrait)
                    y = top
                End If
                For Each cell In cells
                    For i As Integer = 0 To cell.Item2.Length - 1
                        page.AddText(cell.Item2(i), fontSize, New PdfPoint(left + columnLefts(cell.Item1) * scale, y - lineHeight * (i + 1)), font)
                    Next
                Next
                y -= height
            Next
            If page Is Nothing Then builder.AddPage(PageSize.A4, portrait)
        Next
        File.WriteAllBytes(path, builder.Build())
    End Sub

End Class

Public Class ExcelWorksheetCollection
    Inherits List(Of ExcelWorksheet)

    Public Overloads Function Add(name As String) As ExcelWorksheet
        Dim sheet As New ExcelWorksheet(name)
        MyBase.Add(sheet)
        Return sheet
    End Function

End Class
