' Stand-in for GemBox.Spreadsheet's sheet model: cells, rows, columns, styles, print settings,
' footers, print titles, pictures and the autofilter, kept in memory until ExcelFile.Save.
Imports System.Drawing

''' <summary>
''' SetBorders stores only the colour; this stub ignores the borders and style arguments, whereas
''' GemBox draws only the borders named by the flags, in the given line style.
''' </summary>
Public Class ExcelWorksheet

    ' One dictionary a row, keyed by column index.
    Friend ReadOnly RowCells As New List(Of Dictionary(Of Integer, ExcelCell))
    Friend ReadOnly ColumnWidths As New Dictionary(Of Integer, Double)
    Friend AutoFilter As CellRange

    Public ReadOnly Property Name As String
    Public ReadOnly Property PrintOptions As New ExcelPrintOptions
    Public ReadOnly Property Cells As CellRange
    Public ReadOnly Property Rows As ExcelRowCollection
    Public ReadOnly Property Columns As ExcelColumnCollection
    Public ReadOnly Property Pictures As New ExcelPictureCollection
    Public ReadOnly Property HeadersFooters As New SheetHeaderFooter
    Public ReadOnly Property NamedRanges As New NamedRangeCollection

    Friend Sub New(name As String)
        Me.Name = name
        Cells = New CellRange(Me, 0, 0, Integer.MaxValue, Integer.MaxValue)
        Rows = New ExcelRowCollection(Me)
        Columns = New ExcelColumnCollection(Me)
    End Sub

    Friend Function Cell(row As Integer, column As Integer) As ExcelCell
        While RowCells.Count <= row
            RowCells.Add(New Dictionary(Of Integer, ExcelCell))
        End While
        If Not RowCells(row).ContainsKey(column) Then RowCells(row)(column) = New ExcelCell
        Return RowCells(row)(column)
    End Function

    ''' <summary>
    ''' Writes the table at options.StartRow, its column names first when ColumnHeaders is set.
    ''' Cells that already exist keep their links and styles.
    ''' </summary>
    Public Sub InsertDataTable(table As DataTable, options As InsertDataTableOptions)
        Dim row As Integer = options.StartRow
        If options.ColumnHeaders Then
            For c As Integer = 0 To table.Columns.Count - 1
                Cell(row, c).Value = table.Columns(c).ColumnName
            Next
            row += 1
        End If
        For Each dataRow As DataRow In table.Rows
            For c As Integer = 0 To table.Columns.Count - 1
                If Not IsDBNull(dataRow(c)) Then Cell(row, c).Value = dataRow(c)
            Next
            row += 1
        Next
    End Sub

    ''' <summary>
    ''' The number of columns up to the last one holding a value.
    ''' </summary>
    Public Function CalculateMaxUsedColumns() As Integer
        Dim used As Integer = 0
        For Each row In RowCells
            For Each entry In row
                If entry.Value.Value IsNot Nothing Then used = Math.Max(used, entry.Key + 1)
            Next
        Next
        Return used
    End Function

End Class

Public Class InsertDataTableOptions
    Public Property ColumnHeaders As Boolean
    Public Property StartRow As Integer
End Class

Public Class ExcelPrintOptions
    Public Property PrintGridlines As Boolean
    Public Property PrintHeadings As Boolean
    Public Property Portrait As Boolean = True
    Public Property FitWorksheetWidthToPages As Integer
    Public Property LeftMargin As Double = 0.7
    Public Property RightMargin As Double = 0.7
    Public Property BottomMargin As Double = 0.75
    Public Property FooterMargin As Double = 0.3
    Public Property PaperType As PaperType = PaperType.A4
End Class

Public Enum PaperType
    A4 = 9
End Enum

Public Enum LengthUnit
    Pixel
    Millimeter
    ZeroCharacterWidth
End Enum

Public Class ExcelCell

    Public Property Value As Object
    Public ReadOnly Property Hyperlink As New CellHyperlink
    Public ReadOnly Property Style As New CellStyle

End Class

Public Class CellHyperlink
    Public Property Location As String
    Public Property IsExternal As Boolean
End Class

Public Class CellStyle

    Public Property WrapText As Boolean
    Public ReadOnly Property FillPattern As New FillPattern
    Public ReadOnly Property Borders As New CellBorders

End Class

Public Class FillPattern

    Friend Color As Color?

    Public Sub SetSolid(color As Color)
        Me.Color = color
    End Sub

End Class

Public Class CellBorders

    Friend Color As Color?

    ' Every border of a single cell is an outside one, so each call here draws all four sides.
    Public Sub SetBorders(borders As MultipleBorders, color As SpreadsheetColor, style As LineStyle)
        Me.Color = color.ToColor()
    End Sub

End Class

<Flags>
Public Enum MultipleBorders
    Outside = 1
    Inside = 2
    All = 3
End Enum

Public Enum LineStyle
    Thin
End Enum

Public Enum ColorName
    Gray
    BlueViolet
End Enum

Public Structure SpreadsheetColor

    Private ReadOnly name As ColorName

    Private Sub New(name As ColorName)
        Me.name = name
    End Sub

    Public Shared Function FromName(name As ColorName) As SpreadsheetColor
        Return New SpreadsheetColor(name)
    End Function

    Friend Function ToColor() As Color
        Return Color.FromName(name.ToString())
    End Function

End Structure

''' <summary>
''' A block of cells, from (FirstRow, FirstColumn) to (LastRow, LastColumn); a sheet's Cells is
''' the block of all of them.
''' </summary>
Public Class CellRange

    Private ReadOnly sheet As ExcelWorksheet
    Friend ReadOnly FirstRow, FirstColumn, LastRow, LastColumn As Integer

    Friend Sub New(sheet As ExcelWorksheet, firstRow As Integer, firstColumn As Integer, lastRow As Integer, lastColumn As Integer)
        Me.sheet = sheet
        Me.FirstRow = firstRow
        Me.FirstColumn = firstColumn
        Me.LastRow = lastRow
        Me.LastColumn = lastColumn
    End Sub

    Default Public ReadOnly Property Item(row As Integer, column As Integer) As ExcelCell
        Get
            Return sheet.Cell(FirstRow + row, FirstColumn + column)
        End Get
    End Property

    ''' <summary>
    ''' The block named in A1 style, for example "A1:Z1".
    ''' </summary>
    Public Function GetSubrange(name As String) As CellRange
        Dim corners = name.Split(":"c)
        Dim first = ExcelColumnCollection.ParseAddress(corners(0))
        Dim last = ExcelColumnCollection.ParseAddress(corners(corners.Length - 1))
        Return New CellRange(sheet, first.Item1, first.Item2, last.Item1, last.Item2)
    End Function

    Public Function GetSubrangeAbsolute(firstRow As Integer, firstColumn As Integer, lastRow As Integer, lastColumn As Integer) As CellRange
        Return New CellRange(sheet, firstRow, firstColumn, lastRow, lastColumn)
    End Function

    Public ReadOnly Property Style As RangeStyle
        Get
            Return New RangeStyle(Me)
        End Get
    End Property

    Public Function Filter() As RangeFilter
        Return New RangeFilter(sheet, Me)
    End Function

    Friend Iterator Function AllCells() As IEnumerable(Of ExcelCell)
        For r As Integer = FirstRow To LastRow
            For c As Integer = FirstColumn To LastColumn
                Yield sheet.Cell(r, c)
            Next
        Next
    End Function

End Class

Public Class RangeStyle

    Private ReadOnly range As CellRange

    Friend Sub New(range As CellRange)
        Me.range = range
    End Sub

    Public WriteOnly Property WrapText As Boolean
        Set(value As Boolean)
            For Each cell In range.AllCells()
                cell.Style.WrapText = value
            Next
        End Set
    End Property

End Class

Public Class RangeFilter

    Private ReadOnly sheet As ExcelWorksheet
    Private ReadOnly range As CellRange

    Friend Sub New(sheet As ExcelWorksheet, range As CellRange)
        Me.sheet = sheet
        Me.range = range
    End Sub

    Public Sub Apply()
        sheet.AutoFilter = range
    End Sub

End Class

Public Class ExcelRow

    Friend ReadOnly Index As Integer

    Friend Sub New(index As Integer)
        Me.Index = index
    End Sub

End Class

Public Class ExcelRowCollection

    Private ReadOnly sheet As ExcelWorksheet

    Friend Sub New(sheet As ExcelWorksheet)
        Me.sheet = sheet
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return sheet.RowCells.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(index As Integer) As ExcelRow
        Get
            Return New ExcelRow(index)
        End Get
    End Property

    ''' <summary>
    ''' Inserts an empty row at index; the rows from there on move down one, with their cells.
    ''' </summary>
    Public Sub InsertEmpty(index As Integer)
        If index < sheet.RowCells.Count Then sheet.RowCells.Insert(index, New Dictionary(Of Integer, ExcelCell))
    End Sub

End Class

Public Class ExcelColumn

    ' Excel's default column width, in characters.
    Friend Const DefaultWidth As Double = 8.43

    Private ReadOnly sheet As ExcelWorksheet
    Private ReadOnly index As Integer

    Friend Sub New(sheet As ExcelWorksheet, index As Integer)
        Me.sheet = sheet
        Me.index = index
    End Sub

    ''' <summary>
    ''' Sets the width, kept in characters (about 7 pixels each); 0 hides the column.
    ''' </summary>
    Public Sub SetWidth(width As Double, unit As LengthUnit)
        Select Case unit
            Case LengthUnit.Pixel
                width /= 7
            Case LengthUnit.Millimeter
                width = width * 96 / 25.4 / 7
        End Select
        sheet.ColumnWidths(index) = width
    End Sub

End Class

Public Class ExcelColumnCollection

    Private ReadOnly sheet As ExcelWorksheet

    Friend Sub New(sheet As ExcelWorksheet)
        Me.sheet = sheet
    End Sub

    Default Public ReadOnly Property Item(name As String) As ExcelColumn
        Get
            Return New ExcelColumn(sheet, ParseAddress(name & "1").Item2)
        End Get
    End Property

    ''' <summary>
    ''' Row and column index (from 0) of an address such as "B3".
    ''' </summary>
    Friend Shared Function ParseAddress(address As String) As Tuple(Of Integer, Integer)
        Dim column As Integer = 0
        Dim i As Integer = 0
        While i < address.Length AndAlso Char.IsLetter(address(i))
            column = column * 26 + (AscW(Char.ToUpperInvariant(address(i))) - AscW("A"c) + 1)
            i += 1
        End While
        Return Tuple.Create(Integer.Parse(address.Substring(i)) - 1, column - 1)
    End Function

End Class

Public Class ExcelPicture
    Friend Path As String
    Friend Left, Top, Width, Height As Integer
End Class

Public Class ExcelPictureCollection
    Inherits List(Of ExcelPicture)

    ''' <summary>
    ''' Places the picture file at (left, top) with the given size; a missing file throws.
    ''' </summary>
    Public Overloads Sub Add(path As String, left As Double, top As Double, width As Double, height As Double, unit As LengthUnit)
        If Not IO.File.Exists(path) Then Throw New IO.FileNotFoundException("Picture not found.", path)
        ' This stub ignores unit and rounds left, top, width and height to whole numbers, whereas
        ' GemBox reads these values in the unit passed.
        MyBase.Add(New ExcelPicture With {.Path = path, .Left = CInt(left), .Top = CInt(top), .Width = CInt(width), .Height = CInt(height)})
    End Sub

End Class

Public Class SheetHeaderFooter
    Public ReadOnly Property FirstPage As New HeaderFooterPage
    Public ReadOnly Property DefaultPage As New HeaderFooterPage
End Class

Public Class HeaderFooterPage
    Public Property Footer As New HeaderFooter
End Class

Public Class HeaderFooter
    Public ReadOnly Property LeftSection As New HeaderFooterSection
    Public ReadOnly Property RightSection As New HeaderFooterSection
End Class

''' <summary>
''' One part of a footer: text and page fields in the order appended.
''' </summary>
Public Class HeaderFooterSection

    Friend ReadOnly Parts As New List(Of Object)

    Public Function Append(text As String) As HeaderFooterSection
        Parts.Add(text)
        Return Me
    End Function

    Public Function Append(field As HeaderFooterFieldType) As HeaderFooterSection
        Parts.Add(field)
        Return Me
    End Function

End Class

Public Enum HeaderFooterFieldType
    PageNumber
    NumberOfPages
End Enum

Public Class NamedRangeCollection

    Friend PrintTitleRow, PrintTitleCount As Integer

    ''' <summary>
    ''' Repeats count rows, from row on, at the top of every printed page.
    ''' </summary>
    Public Sub SetPrintTitles(row As ExcelRow, count As Integer)
        PrintTitleRow = row.Index
        PrintTitleCount = count
    End Sub

End Class
