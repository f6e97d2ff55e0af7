' Adds PDF export, firmware upload and a few settings menus to the data-logger form. The PDF
' export copies the grid into a DataTable and lays it out in a GemBox worksheet with links,
' stripes, widths, logo, footer and a title block. It then saves the sheet as PDF into a folder
' that the shared gefragt and path fields remember between calls. The all-files export runs the
' single export once per ComboBox2 entry. The firmware upload is chosen on the UI thread and then
' runs in BackgroundWorker2. That worker holds a line-based "Ok" handshake over mySerialPort,
' sends label changes back with Invoke, and counts acknowledged blocks in updateBlocks.
Imports System.IO.Ports
Imports System.IO
Imports System.Threading
Imports GemBox.Spreadsheet

Partial Public Class MED_Datalogger
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Exports the grid currently shown as one PDF named after ComboBox1 and ComboBox2, and is
    ''' refused while BackgroundWorker1 is busy. The whole sheet is built before the folder is asked
    ''' for, so a cancelled folder dialog still costs the full layout work.
    ''' </summary>
    Private Sub PdfToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PdfToolStripMenuItem.Click
        If BackgroundWorker1.IsBusy <> True Then
            Label1.Visible = False

            Dim speicher As New FolderBrowserDialog

            Dim Dateiname(100) As String
            Dim i As Integer = 0
            Dim Char1(0) As Char
            Char1(0) = "."

            ' Only the text before the first dot of the file name is used, so device "T12" with
            ' file "log3.csv" gives "T12-log3.pdf".
            For Each k As String In ComboBox2.Text.Split(Char1)
                Dateiname(i) = k
                i += 1
            Next

            Dim pdfFilename As String

            pdfFilename = ComboBox1.Text + "-" + Dateiname(0) + ".pdf"

            SpreadsheetInfo.SetLicense("YOUR-GEMBOX-LICENSE-KEY")

            Dim excelFile As ExcelFile = New ExcelFile
            Dim excelWorksheet As ExcelWorksheet = excelFile.Worksheets.Add("Log")

            Dim dt As DataTable = New DataTable()

            With excelWorksheet.PrintOptions
                .PrintGridlines = False
                .PrintHeadings = False
                .Portrait = False
                .FitWorksheetWidthToPages = 1

                .LeftMargin = 0.2
                .RightMargin = 0.2
                .BottomMargin = 0.4
                .FooterMargin = 0.2

                .PaperType = PaperType.A4
            End With

            ' Add columns to DataTable.
            For Each column As DataGridViewColumn In TransparentDataGridView1.Columns
                ' One DataTable column per grid column, in grid order, so a grid ColumnIndex is
                ' also the DataTable column index and the sheet column index further down.
                dt.Columns.Add(column.HeaderText, column.ValueType)
            Next

            ' Add rows to DataTable.
            For Each row As DataGridViewRow In TransparentDataGridView1.Rows
                ' dt.Rows.Count - 1 is the row just added. InsertDataTable later puts the headers
                ' in sheet row 0, so data row n lands in sheet row n, which is why the link cells
                ' below use dt.Rows.Count as their row.
                dt.Rows.Add()

                Dim gpslink As String = ""
                Dim latitude As String = ""

                For Each cell As DataGridViewCell In row.Cells
                    ' Columns 24 and 25 (sheet columns Y and Z) carry the coordinates. The first
                    ' value is remembered so that when the second arrives the maps query
                    ' "first,second" is complete, and both cells then get the same link.
                    If cell.ColumnIndex = 24 Or cell.ColumnIndex = 25 Then
                        If cell.ColumnIndex = 24 Then
                            dt.Rows(dt.Rows.Count - 1).Item(cell.ColumnIndex) = cell.Value.ToString
                            latitude = cell.Value.ToString
                            gpslink = "http://www.google.com/maps/?q=" + cell.Value.ToString + ","
                        Else
                            dt.Rows(dt.Rows.Count - 1).Item(cell.ColumnIndex) = cell.Value.ToString
                            gpslink += cell.Value.ToString

                            Dim MyExcelCell As ExcelCell = excelWorksheet.Cells(dt.Rows.Count, cell.ColumnIndex - 1)

                            ' A link is attached only when the column 24 text does not start with
                            ' "N"; the values themselves are written either way.
                            If latitude.Chars(0) <> "N" Then
                                MyExcelCell.Hyperlink.Location = gpslink
                                MyExcelCell.Hyperlink.IsExternal = True
                            End If

                            MyExcelCell = Nothing

                            Dim MyExcelCell1 As ExcelCell = excelWorksheet.Cells(dt.Rows.Count, cell.ColumnIndex)

                            Console.WriteLine(latitude)

                            If latitude.Chars(0) <> "N" Then
                                MyExcelCell1.Hyperlink.Location = gpslink
                                MyExcelCell1.Hyperlink.IsExternal = True
                            End If

                            MyExcelCell1 = Nothing
                        End If
                    Else
                        dt.Rows(dt.Rows.Count - 1).Item(cell.ColumnIndex) = cell.Value.ToString
                    End If
                Next
            Next

            ' Wraps the first sheet row, which InsertDataTable fills with the column headers.
            excelWorksheet.Cells.GetSubrange("A1:Z1").Style.WrapText = True

            ' load datatable at selected location
            excelWorksheet.InsertDataTable(dt,
                New InsertDataTableOptions() With
                {
                    .ColumnHeaders = True,
                    .StartRow = 0
                })



            ' Stripes every used cell, with even sheet rows (header included) light blue and odd
            ' rows white, each with thin borders. This runs before the nine title rows are
            ' inserted, so the pattern moves down together with the data.
            Dim maxcol As Integer = excelWorksheet.CalculateMaxUsedColumns()
            Dim _row, [col] As Integer

            For _row = 0 To excelWorksheet.Rows.Count - 1
                For [col] = 0 To maxcol - 1

                    If _row Mod 2 = 0 Then
                        excelWorksheet.Cells(_row, [col]).Style.FillPattern.SetSolid(Color.LightBlue)
                    Else
                        excelWorksheet.Cells(_row, [col]).Style.FillPattern.SetSolid(Color.White)
                    End If

                    excelWorksheet.Cells(_row, [col]).Style.Borders.SetBorders(MultipleBorders.All, SpreadsheetColor.FromName(ColorName.BlueViolet), LineStyle.Thin)

                Next [col]


            Next _row

            ' Widths are in zero-character units; a width of 0 for U to X keeps those columns out
            ' of the printed page.
            excelWorksheet.Columns("A").SetWidth(8, LengthUnit.ZeroCharacterWidth)
            excelWorksheet.Columns("B").SetWidth(8, LengthUnit.ZeroCharacterWidth)
            excelWorksheet.Columns("C").SetWidth(10, LengthUnit.ZeroCharacterWidth)
            excelWorksheet.Columns("D").SetWidth(10, LengthUnit.ZeroCharacterWidth)
            excelWorksheet.Columns("E").SetWidth(16, LengthUnit.ZeroCharacterWidth)
            excelWorksheet.Columns("F").SetWidth(16, LengthUnit.ZeroCharacterWidth)
            excelWorksheet.Columns("G").SetWidth(14, LengthUnit.ZeroCharacterWidth)
            excelWorksheet.Columns("H").SetWidth(14, LengthUnit.ZeroCharacterWidth)
            excelWorksheet.Columns("I").SetWidth(8, LengthUnit.ZeroCharacterWidth)
            excelWorksheet.Columns("J").SetWidth(11, LengthUnit.ZeroCharacterWidth)
            excelWorksheet.Columns("K").SetWidth(16, LengthUnit.ZeroCharacterWidth)
            excelWorksheet.Columns("L").SetWidth(16, LengthUnit.ZeroCharacterWidth)
            excelWorksheet.Columns("M").SetWidth(10, LengthUnit.ZeroCharacterWidth)
            excelWorksheet.Columns("N").SetWidth(10, LengthUnit.ZeroCharacterWidth)
            excelWorksheet.Columns("O").SetWidth(10, LengthUnit.ZeroCharacterWidth)
            excelWorksheet.Columns("P").SetWidth(15, LengthUnit.ZeroCharacterWidth)
            excelWorksheet.Columns("Q").SetWidth(9, LengthUnit.ZeroCharacterWidth)
            excelWorksheet.Columns("R").SetWidth(8, LengthUnit.ZeroCharacterWidth)
            excelWorksheet.Columns("S").SetWidth(24, LengthUnit.ZeroCharacterWidth)
            excelWorksheet.Columns("T").SetWidth(24, LengthUnit.ZeroCharacterWidth)
            excelWorksheet.Columns("U").SetWidth(0, LengthUnit.ZeroCharacterWidth)
            excelWorksheet.Columns("V").SetWidth(0, LengthUnit.ZeroCharacterWidth)
            excelWorksheet.Columns("W").SetWidth(0, LengthUnit.ZeroCharacterWidth)
            excelWorksheet.Columns("X").SetWidth(0, LengthUnit.ZeroCharacterWidth)

            ' Device names starting with M or V hide the coordinate columns Y and Z as well; any
            ' other name shows them at width 13.
            If (ComboBox1.Text.Chars(0) = "M") Or (ComboBox1.Text.Chars(0) = "V") Then
                excelWorksheet.Columns("Y").SetWidth(0, LengthUnit.ZeroCharacterWidth)
                excelWorksheet.Columns("Z").SetWidth(0, LengthUnit.ZeroCharacterWidth)
            Else
                excelWorksheet.Columns("Y").SetWidth(13, LengthUnit.ZeroCharacterWidth)
                excelWorksheet.Columns("Z").SetWidth(13, LengthUnit.ZeroCharacterWidth)
            End If

            Try
                ' A logo that cannot be added is ignored, so the export still completes without
                ' it.
                excelWorksheet.Pictures.Add(My.Settings.Logo, 0, 0, 150, 88, LengthUnit.Pixel)
            Catch ex As Exception
            End Try


            ' Sprache 0, 1 and 2 select German, English and French text; any other value leaves
            ' the right footer section empty.
            Select Case My.Settings.Sprache
                Case 0
                    excelWorksheet.HeadersFooters.FirstPage.Footer.RightSection.Append("Seite ").Append(HeaderFooterFieldType.PageNumber).Append(" von ").Append(HeaderFooterFieldType.NumberOfPages)
                Case 1
                    excelWorksheet.HeadersFooters.FirstPage.Footer.RightSection.Append("Page ").Append(HeaderFooterFieldType.PageNumber).Append(" from ").Append(HeaderFooterFieldType.NumberOfPages)
                Case 2
                    excelWorksheet.HeadersFooters.FirstPage.Footer.RightSection.Append("Page ").Append(HeaderFooterFieldType.PageNumber).Append(" de ").Append(HeaderFooterFieldType.NumberOfPages)
            End Select

            ' The left footer gets the export time as text, fixed at the moment of export.
            excelWorksheet.HeadersFooters.FirstPage.Footer.LeftSection.Append(DateTime.Now.ToString)

            ' Pages after the first get the same footer content, "page x of y" on the right and
            ' the export time on the left.
            excelWorksheet.HeadersFooters.DefaultPage.Footer = excelWorksheet.HeadersFooters.FirstPage.Footer

            ' Pushes the whole table down nine rows for the title block. Rows 0 to 4 of column D
            ' take the five Kopf settings, row 6 the device and file line, and row 7 the
            ' RichTextBox2 text, while the column headers end up in row 9.
            For m As Integer = 0 To 8
                excelWorksheet.Rows.InsertEmpty(0)
            Next m

            excelWorksheet.Cells(0, 3).Value = My.Settings.Kopf1
            excelWorksheet.Cells(1, 3).Value = My.Settings.Kopf2
            excelWorksheet.Cells(2, 3).Value = My.Settings.Kopf3
            excelWorksheet.Cells(3, 3).Value = My.Settings.Kopf4
            excelWorksheet.Cells(4, 3).Value = My.Settings.Kopf5

            Select Case My.Settings.Sprache
                Case 0
                    excelWorksheet.Cells(6, 0).Value = "Geräte-Nr.: " + ComboBox1.Text + ", " + "Dateiname: " + ComboBox2.Text
                Case 1
                    excelWorksheet.Cells(6, 0).Value = "Tool: " + ComboBox1.Text + ", " + "File: " + ComboBox2.Text
                Case 2
                    excelWorksheet.Cells(6, 0).Value = "Outil: " + ComboBox1.Text + ", " + "Fichier: " + ComboBox2.Text
            End Select


            ' The print titles below cover four rows from row 6, that is rows 6 to 9: device line,
            ' this text, an empty row and the column headers.
            excelWorksheet.Cells(7, 0).Value = RichTextBox2.Text

            ' Repeat the header rows on every printed page.
            excelWorksheet.NamedRanges.SetPrintTitles(excelWorksheet.Rows(6), 4)


            ' gefragt 0 means no folder has been chosen yet. OK stores the folder in path and sets
            ' gefragt to 1, so later exports reuse it without asking; in this file only the
            ' all-files export resets it. Cancel leaves gefragt at 0 and the abort text is shown.
            If gefragt = 0 Then
                Dim ergebnis As DialogResult = speicher.ShowDialog
                If ergebnis = System.Windows.Forms.DialogResult.OK Then
                    gefragt = 1
                    path = speicher.SelectedPath

                End If
            End If

            If gefragt = 1 Then
                Dim Exportpfad As String = path + "\" + pdfFilename

                ' The .pdf extension of the target name makes GemBox write PDF rather than a
                ' spreadsheet format.
                excelFile.Save(Exportpfad)

                Select Case My.Settings.Sprache
                    Case 0
                        Label1.Text = "Export Erfolgreich"
                    Case 1
                        Label1.Text = "Export successful"
                    Case 2
                        Label1.Text = "Export réussi"
                End Select
                Label1.Visible = True

                ' Update paints the label at once, which matters during the all-files loop because
                ' it keeps the UI thread busy until every file is done.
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

        Else

            ' Either worker state blocks the export; only the message depends on the language.
            Select Case My.Settings.Sprache
                Case 0
                    MsgBox("Funktion nicht möglich. Datentransfer aktiv. Mit Abbrechen Datentransfer beenden.")
                Case 1
                    MsgBox("Please cancel datatransfer before export.")
                Case 2
                    MsgBox("Svp annuler le transfert de données avant l'export.")
            End Select
        End If
    End Sub


    ''' <summary>
    ''' Runs on BackgroundWorker2's thread, so every control change goes through Me.Invoke. It waits
    ''' for "Ok", sends "Update", waits, sends the length, and waits again. It then sends blocks of
    ''' up to 512 bytes, each ended by a line end and acknowledged with "Ok", and closes with
    ''' "Fertig". The MsgBox blocks this thread until it is confirmed, so the port is touched only
    ''' after that.
    ''' </summary>
    Private Sub BackgroundWorker2_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker2.DoWork
        Select Case My.Settings.Sprache
            Case 0
                MsgBox("Datentransfer am Gerät aktivieren!")
                Me.Invoke(Sub() Label1.Text = "Update läuft...")
            Case 1
                MsgBox("Please activate datatransfer at the tool.")
                Me.Invoke(Sub() Label1.Text = "Update in progress...")
            Case 2
                MsgBox("Svp activer le transfert de données sur l'outil.")
                Me.Invoke(Sub() Label1.Text = "Mise à jour en cours…")
        End Select

        Me.Invoke(Sub() Label1.Visible = True)
        Me.Invoke(Sub() Label1.Update())

        Thread.Sleep(200)

        ' Fixed link settings: 115200 baud, 8 data bits, no parity, one stop bit, no handshake.
        mySerialPort.BaudRate = 115200
        mySerialPort.Parity = Parity.None
        mySerialPort.StopBits = StopBits.One
        mySerialPort.DataBits = 8
        mySerialPort.Handshake = Handshake.None
        ' Each ReadLine waits at most 10 seconds; when no line arrives in time it throws a
        ' TimeoutException, which ends DoWork with that error.
        mySerialPort.ReadTimeout = 10000
        ' The port's Encoding decides which bytes go on the wire for each Char written in the
        ' block loop, so the transferred firmware depends on this setting.
        mySerialPort.Encoding = System.Text.Encoding.GetEncoding(28591)

        Dim reply As String

        reply = Nothing
        If mySerialPort.IsOpen = False Then mySerialPort.Open()

        ' Every line that is not exactly "Ok" is read and discarded, so the tool may send other
        ' text before it acknowledges.
        Do While reply <> "Ok"
            reply = mySerialPort.ReadLine()
        Loop

        Dim DataBinary As BinaryReader
        Dim BinaryLength As Integer

        DataBinary = New BinaryReader(File.OpenRead(firmwarePath))
        ' BinaryPos and BinaryLength count bytes; the total comes from FileInfo, not from the
        ' reader.
        BinaryLength = New System.IO.FileInfo(firmwarePath).Length()

        Dim BinaryPos As Integer

        BinaryPos = 0

        mySerialPort.WriteLine("Update")

        reply = ""
        Do While reply <> "Ok"
            reply = mySerialPort.ReadLine()
        Loop

        Thread.Sleep(100)
        ' The length goes out as decimal text followed by the port's NewLine, for example "1300".
        mySerialPort.WriteLine(BinaryLength)

        reply = ""
        Do While reply <> "Ok"
            reply = mySerialPort.ReadLine()
        Loop

        Thread.Sleep(100)

        Dim receivedCount As Integer = 0

        ' For a 1300-byte file this sends blocks of 512, 512 and 276 bytes and waits for three
        ' acknowledgements, with three progress updates.
        Do While BinaryPos < BinaryLength
            ' The buffer is recreated for each block, and only its first receivedCount entries are
            ' sent.
            Dim transferbuffer(512) As Byte
            receivedCount = 0

            Do While receivedCount < 512 And BinaryPos < BinaryLength
                transferbuffer(receivedCount) = DataBinary.ReadByte()
                receivedCount += 1
                BinaryPos += 1
            Loop

            For k As Integer = 0 To receivedCount - 1 Step 1
                ' Each byte is written as its own Char, so a block reaches the port as
                ' receivedCount single-character writes.
                mySerialPort.Write(Convert.ToChar(transferbuffer(k)))
            Next

            ' The line end closes the block, and the next block is read from the file only after
            ' the tool answers "Ok".
            mySerialPort.WriteLine("")

            reply = ""
            Do While reply <> "Ok"
                reply = mySerialPort.ReadLine()
            Loop


            Select Case My.Settings.Sprache
                Case 0
                    ' Invoke runs the setter on the UI thread and waits for it, so updateBlocks
                    ' grows exactly once per acknowledged block before the next block is sent.
                    Me.Invoke(New UpdateCallback(AddressOf Me.SetProgressTextGerman))
                Case 1
                    Me.Invoke(New UpdateCallback(AddressOf Me.SetProgressTextEnglish))
                Case 2
                    Me.Invoke(New UpdateCallback(AddressOf Me.SetProgressTextFrench))
            End Select

            Me.Invoke(Sub() Label4.Visible = True)
            Me.Invoke(Sub() Label4.Update())
        Loop
        DataBinary.Close()

        ' Unlike the other commands, "Fertig" is sent without a line end.
        mySerialPort.Write("Fertig")

        Select Case My.Settings.Sprache
            Case 0
                Me.Invoke(Sub() Label1.Text = "Update abgeschlossen.")
            Case 1
                Me.Invoke(Sub() Label1.Text = "Update successful.")
            Case 2
                Me.Invoke(Sub() Label1.Text = "Mise à jour réussie.")
        End Select

        Me.Invoke(Sub() Label1.Visible = True)
        Me.Invoke(Sub() Label1.Update())

        Console.WriteLine("Fertig")
        ' CancelAsync only raises CancellationPending, and DoWork returns right after anyway. It
        ' needs WorkerSupportsCancellation, which the start handler sets, or it throws
        ' InvalidOperationException.
        BackgroundWorker2.CancelAsync()

    End Sub

    ''' <summary>
    ''' Signature of the parameterless progress setters passed to Me.Invoke.
    ''' </summary>
    Delegate Sub UpdateCallback()

    ''' <summary>
    ''' Counts the firmware blocks the tool has acknowledged and gives the share of the file sent.
    ''' </summary>
    Private Function UpdatePercent() As Integer
        updateBlocks += 1
        ' For a 1300-byte file: after block 1, 512*100/1300 = 39.4 gives 39; after block 2, 78.8
        ' gives 79; after block 3, 118.2 is capped to 100. CLng keeps the product from overflowing
        ' Integer once more than 41943 blocks (about 21 MB) are counted.
        Return CInt(Math.Min(100, CLng(updateBlocks) * 512 * 100 / New FileInfo(firmwarePath).Length))
    End Function

    ''' <summary>
    ''' Each language setter calls UpdatePercent, so running any one of them is also what advances
    ''' the block count.
    ''' </summary>
    Private Sub SetProgressTextGerman()
        Label4.Text = "Übertragen: " & UpdatePercent() & " %"
    End Sub

    Private Sub SetProgressTextEnglish()
        Label4.Text = "Transferred: " & UpdatePercent() & " %"
    End Sub

    Private Sub SetProgressTextFrench()
        Label4.Text = "Transféré: " & UpdatePercent() & " %"
    End Sub

    ''' <summary>
    ''' Starts a firmware update only when both workers are idle. It asks for the password in the
    ''' current language, returns on a mismatch, and then lets the user pick a .bin file.
    ''' </summary>
    Private Sub SoftwareaktualisierenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SoftwareaktualisierenToolStripMenuItem.Click
        If BackgroundWorker1.IsBusy <> True And BackgroundWorker2.IsBusy <> True Then
            Select Case My.Settings.Sprache
                Case 0
                    Dim update As String = InputBox("Bitte für das Update das Kennwort eingeben." + vbCrLf + "Achtung, Gerät startet nach dem Update neu.", defaultResponse:="", Title:="Kennwort eingeben")
                    If update <> "<UpdatePassword>" Then
                        MsgBox("Kennwort falsch!")

                        Exit Sub
                    End If
                Case 1
                    Dim update As String = InputBox("Please insert password for update." + vbCrLf + "Attention, tool will restart after update.", defaultResponse:="", Title:="Insert password")
                    If update <> "<UpdatePassword>" Then
                        MsgBox("Wrong password!")

                        Exit Sub
                    End If
                Case 2
                    Dim update As String = InputBox("Svp entrer mot de passe pour la mise à jour." + vbCrLf + "Attention, l'outil va redémarrer après lamise à jour.", defaultResponse:="", Title:="Saisir mot de passe")
                    If update <> "<UpdatePassword>" Then
                        MsgBox("Mot de passe erroné!")

                        Exit Sub
                    End If
            End Select

            openFileDialog1.Filter = ".bin|*.bin"

            If openFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

                ' The worker reads firmwarePath and UpdatePercent reads it too; updateBlocks is
                ' reset here so each update's percentage starts from zero.
                firmwarePath = openFileDialog1.FileName
                updateBlocks = 0

                ' Set before the worker starts because the worker itself calls CancelAsync at its
                ' end, which would throw without this flag.
                BackgroundWorker2.WorkerSupportsCancellation = True
                BackgroundWorker2.RunWorkerAsync()
            End If
        Else

            Select Case My.Settings.Sprache
                Case 0
                    MsgBox("Funktion nicht möglich. Datentransfer aktiv. Mit Abbrechen Datentransfer beenden.")
                Case 1
                    MsgBox("Please cancel datatransfer before export.")
                Case 2
                    MsgBox("Svp annuler le transfert de données avant l'export.")
            End Select

        End If
    End Sub

    ''' <summary>
    ''' Exports every ComboBox2 entry from last to first by selecting it and running the single
    ''' export, which exports whatever the grid holds at that point. Setting gefragt to 0 makes the
    ''' first export ask for a folder while the following ones reuse it. The reset at the end makes
    ''' the next export ask again.
    ''' </summary>
    Private Sub AlleInpdfToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AlleInpdfToolStripMenuItem.Click
        gefragt = 0
        For i As Integer = ComboBox2.Items.Count To 1 Step -1
            ComboBox2.SelectedIndex = i - 1
            ' The export handler ignores its arguments, so passing e for both is enough; it still
            ' checks BackgroundWorker1 on each call.
            PdfToolStripMenuItem_Click(e, e)

        Next
        gefragt = 0
    End Sub

    Private Sub KopfdatenÄndernToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles KopfdatenÄndernToolStripMenuItem.Click

        ' The captions of the ChangeHeader form are set in the current language every time, just
        ' before it is shown as a modal dialog.
        With ChangeHeader
            Select Case My.Settings.Sprache
                Case 0
                    .Text = "Kopfdaten ändern"
                    .Button1.Text = "Speichern"
                    .Button2.Text = "Abbrechen"

                    .Label1.Text = "Name:"
                    .Label2.Text = "Straße:"
                    .Label3.Text = "Ort:"
                    .Label4.Text = "E-Mail:"
                    .Label5.Text = "Telefonnr.:"

                Case 1
                    .Text = "Change header"
                    .Button1.Text = "Save"
                    .Button2.Text = "Cancel"

                    .Label1.Text = "Name:"
                    .Label2.Text = "Street:"
                    .Label3.Text = "Place:"
                    .Label4.Text = "E-Mail:"
                    .Label5.Text = "Phone:"

                Case 2
                    .Text = "Changer l'en-tête"
                    .Button1.Text = "Sauvegarder"
                    .Button2.Text = "Annuler"

                    .Label1.Text = "Nom:"
                    .Label2.Text = "Rue:"
                    .Label3.Text = "Lieu:"
                    .Label4.Text = "E-Mail:"
                    .Label5.Text = "Téléphone:"

            End Select
            .ShowDialog()
        End With
    End Sub

    Private Sub SeriennummerSendenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SeriennummerSendenToolStripMenuItem.Click
        ' Stores the menu item's check state as 1 (checked) or 0 (unchecked) in
        ' My.Settings.Daptiq.
        If SeriennummerSendenToolStripMenuItem.Checked = True Then My.Settings.Daptiq = 1

        If SeriennummerSendenToolStripMenuItem.Checked = False Then My.Settings.Daptiq = 0
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' MyBase.Dispose sits in Finally, so it runs even if disposing the components throws.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
