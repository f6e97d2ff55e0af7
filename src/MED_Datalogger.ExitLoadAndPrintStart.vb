' Lets the user quit, print the grid or start the data transfer, and guards each of these against
' a running BackgroundWorker1. Both exit paths close the serial port and quit only when no
' transfer is active. Otherwise they show a notice in the language chosen by My.Settings.Sprache
' (0 German, 1 English, 2 French); any other value shows nothing. Printing resets the shared
' paging fields before the dialog and again in BeginPrint, so each job starts at row zero on page
' one.
Imports System.IO.Ports

Partial Public Class MED_Datalogger
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Same logic as the Exit menu item below, so keep both in step when changing the exit rules.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If Not BackgroundWorker1.IsBusy Then
            If mySerialPort.IsOpen Then
                mySerialPort.Close()
            End If
            Application.Exit()
            Return
        End If
        Select Case My.Settings.Sprache
            Case 0
                MsgBox("Funktion nicht möglich. Datentransfer aktiv. Mit Abbrechen Datentransfer beenden.", MsgBoxStyle.OkOnly)
            Case 1
                MsgBox("Please cancel datatransfer before exit.", MsgBoxStyle.OkOnly)
            Case 2
                MsgBox("Svp annuler le transfert de données avant de sortir.", MsgBoxStyle.OkOnly)
        End Select
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs)
        ' CStr(Nothing) gives an empty string, so this writes a blank line before the exchange.
        Console.WriteLine(CStr(Nothing))
        ' Sends the command followed by the port's NewLine terminator. ReadLine then blocks until
        ' a full reply line arrives, or throws TimeoutException once the port's ReadTimeout
        ' expires.
        mySerialPort.WriteLine("Log")
        Console.WriteLine(mySerialPort.ReadLine())
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Try
            ' The first character of the selection goes to toolFamily and the whole selection to
            ' serialNumber. An empty selection makes Text(0) throw, and toolFamily is then left
            ' empty.
            toolFamily = ComboBox1.Text(0)
            serialNumber = ComboBox1.Text
            ' A selection starting with "G" also leaves toolFamily empty.
            If ComboBox1.Text(0) = "G" Then
                toolFamily = ""
            End If
        Catch ex As Exception
            toolFamily = ""
        End Try
        ' Button4 becomes visible even when a transfer is already running.
        Button4.Visible = True
        ' RunWorkerAsync throws while the worker is busy, so a repeated click only refreshes
        ' toolFamily and serialNumber.
        If Not BackgroundWorker1.IsBusy Then
            ' CancelAsync on this worker throws InvalidOperationException unless this flag is set
            ' first.
            BackgroundWorker1.WorkerSupportsCancellation = True
            BackgroundWorker1.RunWorkerAsync()
        End If
    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        If Not BackgroundWorker1.IsBusy Then
            If mySerialPort.IsOpen Then
                mySerialPort.Close()
            End If
            Application.Exit()
            Return
        End If
        Select Case My.Settings.Sprache
            Case 0
                MsgBox("Funktion nicht möglich. Datentransfer aktiv. Mit Abbrechen Datentransfer beenden.", MsgBoxStyle.OkOnly)
            Case 1
                MsgBox("Please cancel datatransfer before exit.", MsgBoxStyle.OkOnly)
            Case 2
                MsgBox("Svp annuler le transfert de données avant de sortir.", MsgBoxStyle.OkOnly)
        End Select
    End Sub

    Private Sub DruckenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DruckenToolStripMenuItem.Click
        If Not BackgroundWorker1.IsBusy Then
            printDialog.Document = PrintDocument1
            printDialog.UseEXDialog = True
            ' These counters are reset even when the dialog is then cancelled.
            iRow = 0
            iTmpWidth = 0
            iHeaderHeight = 0
            iPage = 1
            If DialogResult.OK = printDialog.ShowDialog() Then
                ' The arguments are left, right, top and bottom in hundredths of an inch, that is
                ' 0.2, 0.3, 1.0 and 0.6 inches.
                Dim margins As New System.Drawing.Printing.Margins(20, 30, 100, 60)
                PrintDocument1.DefaultPageSettings.Margins = margins
                PrintDocument1.DefaultPageSettings.Landscape = True
                ' Mono swaps a landscape page's margins and has CUPS turn only the first page: a
                ' landscape-shaped paper printed upright gives the same page.
                If Type.GetType("Mono.Runtime") IsNot Nothing Then
                    Dim paper = PrintDocument1.DefaultPageSettings.PaperSize
                    ' For example, an 850 x 1100 sheet becomes 1100 x 850, which is wider than
                    ' tall, so printing it upright yields a landscape page.
                    PrintDocument1.DefaultPageSettings.PaperSize = New System.Drawing.Printing.PaperSize(paper.PaperName, Math.Max(paper.Width, paper.Height), Math.Min(paper.Width, paper.Height))
                    PrintDocument1.DefaultPageSettings.Landscape = False
                End If
                ' The print job is named after the current ComboBox2 text.
                PrintDocument1.DocumentName = ComboBox2.Text
                PrintDocument1.Print()
                Return
            End If
        Else
            Select Case My.Settings.Sprache
                Case 0
                    MsgBox("Funktion nicht möglich. Datentransfer aktiv. Mit Abbrechen Datentransfer beenden.", MsgBoxStyle.OkOnly)
                Case 1
                    MsgBox("Please cancel datatransfer before print.", MsgBoxStyle.OkOnly)
                Case 2
                    MsgBox("Veuillez annuler le transfert de données avant d'imprimer.", MsgBoxStyle.OkOnly)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Runs once per job, before any page is printed. It clears the column positions and flags so a
    ''' second print does not reuse the previous job's layout.
    ''' </summary>
    Private Sub PrintDocument1_BeginPrint(sender As Object, e As System.Drawing.Printing.PrintEventArgs) Handles PrintDocument1.BeginPrint
        Try
            strFormat.Alignment = StringAlignment.Center
            strFormat.LineAlignment = StringAlignment.Center
            strFormat.FormatFlags = StringFormatFlags.NoFontFallback
            strFormat.Trimming = StringTrimming.EllipsisWord
            arrColumnLefts.Clear()
            arrColumnWidths.Clear()
            iCellHeight = 0
            iCount = 0
            bFirstPage = True
            bNewPage = True
            iTotalWidth = 0
            ' Sums the pixel widths of every column, hidden ones included, because Columns holds
            ' all of them regardless of Visible.
            For Each dgvGridCol As DataGridViewColumn In TransparentDataGridView1.Columns
                iTotalWidth += dgvGridCol.Width
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
    End Sub

End Class
