' Edits the tool and log descriptions stored in the SQLite database, deletes a log together with
' its rows, switches the interface language, and runs exports or closes over every log listed in
' ComboBox2. Each database handler opens its own connection to medlog.sqlite and finds the tool ID
' from the ComboBox1 text. Where a log is involved, it also finds the log ID from the ComboBox2
' text together with that tool ID, then updates or deletes and reloads the affected text box or
' list. The three database handlers return at once while BackgroundWorker1 is busy. The batch
' handlers select each ComboBox2 entry in turn, from last to first, and call the single-log
' handler; they reset the shared gefragt or all field around the loop. A language choice is saved
' in My.Settings.Sprache, and the application restarts to apply it.
Imports System.Data.SQLite
Imports System.IO.Ports

Partial Public Class MED_Datalogger
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loads the Bezeichnung of the tool named in ComboBox1 into RichTextBox1, lets the user edit
    ''' it in Form2, writes it back on OK and reloads RichTextBox1 from the database.
    ''' </summary>
    Private Sub LogBeschreibungEingebenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LogBeschreibungEingebenToolStripMenuItem.Click
        If (BackgroundWorker1.IsBusy) Then Exit Sub

        Dim dbcon As SQLiteConnection
        dbcon = New SQLiteConnection("Data Source=medlog.sqlite;Version=3")
        dbcon.Open()
        ' Form2 used this way is the default instance, so the captions and text set below go to
        ' the same instance that ShowDialog later shows.
        Dim myform As Form2 = Form2
        Dim sqlquery As String = "SELECT * FROM tools WHERE Tool= @tool"
        Dim selcmd As New SQLiteCommand(sqlquery, dbcon)
        selcmd.Parameters.AddWithValue("@tool", ComboBox1.Text)
        Dim myReader As SQLiteDataReader = selcmd.ExecuteReader()

        Dim quelle As String = Nothing
        ' If several tool rows share the name, the ID of the last row read is kept; if none match,
        ' quelle stays Nothing, the ID query returns no rows and RichTextBox1 stays empty.
        Do While myReader.Read()
            quelle = myReader("ID")

        Loop

        Dim sqlquery2 As String = "SELECT * FROM tools WHERE ID = @id"
        Dim selcmd2 As New SQLiteCommand(sqlquery2, dbcon)
        selcmd2.Parameters.AddWithValue("@id", quelle)
        Dim myReader2 As SQLiteDataReader = selcmd2.ExecuteReader()

        RichTextBox1.Clear()
        Do While myReader2.Read()
            ' A value AppendText cannot take, such as a DBNull Bezeichnung converted to String,
            ' raises an exception that is swallowed here, so that row adds nothing.
            Try
                RichTextBox1.AppendText(myReader2("Bezeichnung"))
            Catch ex As Exception

            End Try

        Loop
        ' Sprache chooses the caption language; any value other than 0, 1 or 2 leaves Form2 with
        ' whatever captions it already had.
        Select Case My.Settings.Sprache
            Case 0
                myform.Label1.Text = "Bezeichnung für " & ComboBox1.Text & " eingeben"
                myform.Text = "Beichung ändern"
                myform.Button1.Text = "Speichern"
            Case 1
                myform.Label1.Text = "Enter description for " & ComboBox1.Text & ""
                myform.Text = "Change description"
                myform.Button1.Text = "Save"
            Case 2
                myform.Label1.Text = "Entrer la dénomination pour " & ComboBox1.Text & ""
                myform.Text = "Changer de dénomination"
                myform.Button1.Text = "Sauvegarder"
        End Select

        ' The dialog starts with the current description, so the user edits it instead of typing
        ' it again.
        myform.RichTextBox1.Text = RichTextBox1.Text

        myform.Label1.Update()

        ' ShowDialog blocks until Form2 closes. Only a save writes the text below.
        If myform.ShowDialog() <> DialogResult.OK Then
            dbcon.Close()
            Exit Sub
        End If

        ' The UPDATE matches by tool name rather than by the ID found above, so every tools row
        ' with that name receives the new text.
        Dim sqlquery1 As String = "UPDATE tools SET Bezeichnung = @bezeichnung WHERE Tool = @tool"
        Dim selcmd1 As New SQLiteCommand(sqlquery1, dbcon)
        selcmd1.Parameters.AddWithValue("@bezeichnung", myform.RichTextBox1.Text)
        selcmd1.Parameters.AddWithValue("@tool", ComboBox1.Text)
        selcmd1.ExecuteNonQuery()
        ' Reading the row back makes RichTextBox1 show the stored text rather than what was typed.
        sqlquery = "SELECT * FROM tools WHERE Tool= @tool"
        Dim selcmd5 As New SQLiteCommand(sqlquery, dbcon)
        selcmd5.Parameters.AddWithValue("@tool", ComboBox1.Text)
        Dim myReader5 As SQLiteDataReader = selcmd5.ExecuteReader()

        Dim quelle1 As String = Nothing
        Do While myReader5.Read()
            quelle1 = myReader5("ID")

        Loop

        Dim sqlquery8 As String = "SELECT * FROM tools WHERE ID = @id"
        Dim selcmd8 As New SQLiteCommand(sqlquery8, dbcon)
        selcmd8.Parameters.AddWithValue("@id", quelle1)
        Dim myReader9 As SQLiteDataReader = selcmd8.ExecuteReader()
        RichTextBox1.Clear()
        Do While myReader9.Read()
            Try
                RichTextBox1.AppendText(myReader9("Bezeichnung"))
            Catch ex As Exception

            End Try

        Loop

        dbcon.Close()
    End Sub


    ''' <summary>
    ''' Edits the Bemerkung of one log. It looks up the tool ID (TID) from ComboBox1, then the log
    ''' ID (LID) from the ComboBox2 name within that tool, and saves the text from Form2 on OK.
    ''' </summary>
    Private Sub DateibeschreibungEingebenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DateibeschreibungEingebenToolStripMenuItem.Click
        If (BackgroundWorker1.IsBusy) Then Exit Sub

        Dim dbcon As SQLiteConnection
        dbcon = New SQLiteConnection("Data Source=medlog.sqlite;Version=3")
        dbcon.Open()


        Dim sqlquery As String = "SELECT * FROM tools WHERE Tool= @tool"
        Dim selcmd As New SQLiteCommand(sqlquery, dbcon)
        selcmd.Parameters.AddWithValue("@tool", ComboBox1.Text)
        Dim myReader As SQLiteDataReader = selcmd.ExecuteReader()

        Dim TID As String = ""
        Do While myReader.Read()
            TID = myReader("ID")
        Loop

        ' Log names are matched only within the selected tool, so a log with the same name under
        ' another tool is not found.
        sqlquery = "SELECT * FROM logs WHERE Name = @name AND TID = @tid"
        Dim selcmd1 As New SQLiteCommand(sqlquery, dbcon)
        selcmd1.Parameters.AddWithValue("@name", ComboBox2.Text)
        selcmd1.Parameters.AddWithValue("@tid", TID)
        Dim myReader1 As SQLiteDataReader = selcmd1.ExecuteReader()

        Dim LID As String = ""
        ' If several logs under the tool share the name, LID holds the ID of the last one read,
        ' and only that row is updated.
        Do While myReader1.Read()
            LID = myReader1("ID")
        Loop
        Dim myform As Form2 = Form2
        myform.RichTextBox1.Text = Nothing
        Select Case My.Settings.Sprache
            Case 0
                myform.Label1.Text = "Bezeichnung für " & ComboBox1.Text & " eingeben"
                myform.Text = "Bezeichung ändern"
                myform.Button1.Text = "Speichern"
            Case 1
                myform.Label1.Text = "Enter description for " & ComboBox1.Text & ""
                myform.Text = "Change description"
                myform.Button1.Text = "Save"
            Case 2
                myform.Label1.Text = "Entrer la dénomination pour " & ComboBox1.Text & ""
                myform.Text = "Changer de dénomination"
                myform.Button1.Text = "Sauvegarder"
        End Select

        ' The dialog starts with the remark currently shown in RichTextBox2.
        myform.RichTextBox1.Text = RichTextBox2.Text

        myform.Label1.Update()
        If myform.ShowDialog() <> DialogResult.OK Then
            dbcon.Close()
            Exit Sub
        End If
        Dim text As String = myform.RichTextBox1.Text
        sqlquery = "UPDATE  logs SET Bemerkung = @bemerkung WHERE ID = @id"
        Dim selcmd2 As New SQLiteCommand(sqlquery, dbcon)
        selcmd2.Parameters.AddWithValue("@bemerkung", text)
        selcmd2.Parameters.AddWithValue("@id", LID)
        selcmd2.ExecuteNonQuery()
        ' RichTextBox2 is rebuilt from the stored remarks; with several same-named logs under the
        ' tool, their remarks are appended one after another.
        sqlquery = "SELECT * FROM logs WHERE Name = @name AND TID = @tid"
        Dim selcmd3 As New SQLiteCommand(sqlquery, dbcon)
        selcmd3.Parameters.AddWithValue("@name", ComboBox2.Text)
        selcmd3.Parameters.AddWithValue("@tid", TID)
        Dim myReader3 As SQLiteDataReader = selcmd3.ExecuteReader()
        RichTextBox2.Clear()
        Do While myReader3.Read()
            Try
                RichTextBox2.AppendText(myReader3("Bemerkung"))
            Catch ex As Exception

            End Try

        Loop
        dbcon.Close()

    End Sub

    ''' <summary>
    ''' After a confirmation in the current language, deletes the selected log. Its satz and satzmad
    ''' rows are removed by LID first, then the logs row; the grid is then cleared and the tool
    ''' description and log list are reloaded.
    ''' </summary>
    Private Sub DateiAusDatenbankLöschenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DateiAusDatenbankLöschenToolStripMenuItem.Click
        If (BackgroundWorker1.IsBusy) Then Exit Sub

        Dim msg1 As MsgBoxResult

        Select Case My.Settings.Sprache
            Case 0
                Dim msgbox1 As String = "Achtung der Datensatz wird unwiederuflich aus der Datenbank gelöscht."
                ' MsgBoxStyle values are bit flags combined by addition; DefaultButton2 makes
                ' Cancel the preselected button, so pressing Enter does not delete.
                Dim msgbox3 As MsgBoxStyle = MsgBoxStyle.OkCancel + MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Question
                Dim msgbox2 As String = "Datensatz aus Datenbank löschen"
                msg1 = MsgBox(msgbox1, msgbox3, msgbox2)
            Case 1
                Dim msgbox1 As String = "Warning: The File will be deleted permanently from database."
                Dim msgbox3 As MsgBoxStyle = MsgBoxStyle.OkCancel + MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Question
                Dim msgbox2 As String = "Delete file"
                msg1 = MsgBox(msgbox1, msgbox3, msgbox2)
            Case 2
                Dim msgbox1 As String = "Attention: le fichier sera supprimé définitivement de la BDD."
                Dim msgbox3 As MsgBoxStyle = MsgBoxStyle.OkCancel + MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Question
                Dim msgbox2 As String = "Supprimer le fichier"
                msg1 = MsgBox(msgbox1, msgbox3, msgbox2)
        End Select

        ' If Sprache is not 0, 1 or 2, no prompt is shown, msg1 keeps its default of 0 and nothing
        ' is deleted.
        If msg1 = MsgBoxResult.Ok Then
            Dim dbcon As SQLiteConnection
            dbcon = New SQLiteConnection("Data Source=medlog.sqlite;Version=3")
            dbcon.Open()

            Dim sqlquery As String = "SELECT * FROM tools WHERE Tool= @tool"
            Dim selcmd As New SQLiteCommand(sqlquery, dbcon)
            selcmd.Parameters.AddWithValue("@tool", ComboBox1.Text)
            Dim myReader As SQLiteDataReader = selcmd.ExecuteReader()
            Dim TID As String = ""
            Do While myReader.Read()
                TID = myReader("ID")
            Loop

            sqlquery = "SELECT * FROM logs WHERE Name = @name AND TID = @tid"
            Dim selcmd1 As New SQLiteCommand(sqlquery, dbcon)
            selcmd1.Parameters.AddWithValue("@name", ComboBox2.Text)
            selcmd1.Parameters.AddWithValue("@tid", TID)
            Dim myReader1 As SQLiteDataReader = selcmd1.ExecuteReader()

            Dim LID As String = ""
            Do While myReader1.Read()
                LID = myReader1("ID")
            Loop

            ' Each child-table delete has its own Try, so a failure in one still lets the other
            ' delete and the logs delete run.
            Try
                sqlquery = "DELETE from satz WHERE LID = @lid"
                Dim selcmd4 As New SQLiteCommand(sqlquery, dbcon)
                selcmd4.Parameters.AddWithValue("@lid", LID)
                selcmd4.ExecuteNonQuery()
            Catch ex As Exception

            End Try
            Try
                sqlquery = "DELETE from satzmad WHERE LID = @lid"
                Dim selcmd6 As New SQLiteCommand(sqlquery, dbcon)
                selcmd6.Parameters.AddWithValue("@lid", LID)
                selcmd6.ExecuteNonQuery()
            Catch ex As Exception

            End Try

            ' The log row goes after its satz and satzmad rows; this statement has no Try, so an
            ' error here propagates to the caller.
            sqlquery = "DELETE from logs WHERE ID = @id"
            Dim selcmd2 As New SQLiteCommand(sqlquery, dbcon)
            selcmd2.Parameters.AddWithValue("@id", LID)
            selcmd2.ExecuteNonQuery()


            ' The deleted log can no longer be selected, so the grid and the log list are emptied
            ' before the list is refilled.
            ' Under Mono an emptied grid that was scrolled right fails to paint; moving to the first
            ' cell first scrolls it back.
            If TransparentDataGridView1.Rows.Count > 0 Then TransparentDataGridView1.CurrentCell = TransparentDataGridView1(0, 0)
            TransparentDataGridView1.DataSource = Nothing
            TransparentDataGridView1.Refresh()

            ComboBox2.Text = ""
            ComboBox2.Items.Clear()

            ' The tool is looked up again by name so the description box and the log list can be
            ' rebuilt for it.
            Dim name As String = ComboBox1.Text

            sqlquery = "SELECT * FROM tools WHERE Tool= @tool"
            Dim selcmd11 As New SQLiteCommand(sqlquery, dbcon)
            selcmd11.Parameters.AddWithValue("@tool", name)
            Dim myReader11 As SQLiteDataReader = selcmd11.ExecuteReader()

            Dim quelle As String = Nothing

            Do While myReader11.Read()
                quelle = myReader11("ID")

            Loop

            Dim sqlquery8 As String = "SELECT * FROM tools WHERE ID = @id"
            Dim selcmd8 As New SQLiteCommand(sqlquery8, dbcon)
            selcmd8.Parameters.AddWithValue("@id", quelle)
            Dim myReader9 As SQLiteDataReader = selcmd8.ExecuteReader()
            RichTextBox1.Clear()
            Do While myReader9.Read()
                Try
                    RichTextBox1.AppendText(myReader9("Bezeichnung"))
                Catch ex As Exception

                End Try

            Loop


            ' Refills ComboBox2 with the names of the tool's remaining logs; the deleted log no
            ' longer appears.
            sqlquery = "SELECT * FROM Logs WHERE TID= @tid"
            Dim selcmd10 As New SQLiteCommand(sqlquery, dbcon)
            selcmd10.Parameters.AddWithValue("@tid", quelle)
            Dim myReader10 As SQLiteDataReader = selcmd10.ExecuteReader()
            ComboBox2.Items.Clear()
            Do While myReader10.Read()
                ComboBox2.Items.Add(myReader10("Name"))
            Loop
            dbcon.Close()

        End If
    End Sub
    ''' <summary>
    ''' When unchecked, this item checks German, unchecks the other two, saves Sprache 0 and
    ''' restarts so the forms rebuild their captions. When already checked, it only unchecks itself
    ''' and the saved language stays unchanged.
    ''' </summary>
    Private Sub DeutschToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeutschToolStripMenuItem.Click

        If DeutschToolStripMenuItem.Checked = False Then
            DeutschToolStripMenuItem.CheckState = CheckState.Checked
            EnglischToolStripMenuItem.CheckState = CheckState.Unchecked
            FrenchToolStripMenuItem.CheckState = CheckState.Unchecked
            My.Settings.Sprache = 0
            My.Settings.Save()
        Else
            DeutschToolStripMenuItem.CheckState = CheckState.Unchecked
        End If

        ' The restart runs in both branches, so even a click that changes nothing reloads the
        ' application.
        Application.Restart()

    End Sub
    ''' <summary>
    ''' Same pattern as the German item, with Sprache 1 for English.
    ''' </summary>
    Private Sub EnglischToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EnglischToolStripMenuItem.Click

        If EnglischToolStripMenuItem.Checked = False Then
            DeutschToolStripMenuItem.CheckState = CheckState.Unchecked
            EnglischToolStripMenuItem.CheckState = CheckState.Checked
            FrenchToolStripMenuItem.CheckState = CheckState.Unchecked
            My.Settings.Sprache = 1
            My.Settings.Save()
        Else
            EnglischToolStripMenuItem.CheckState = CheckState.Unchecked
        End If

        Application.Restart()


    End Sub
    ''' <summary>
    ''' Same pattern as the German item, with Sprache 2 for French.
    ''' </summary>
    Private Sub FrenchToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FrenchToolStripMenuItem.Click

        If FrenchToolStripMenuItem.Checked = False Then
            DeutschToolStripMenuItem.CheckState = CheckState.Unchecked
            EnglischToolStripMenuItem.CheckState = CheckState.Unchecked
            FrenchToolStripMenuItem.CheckState = CheckState.Checked
            My.Settings.Sprache = 2
            My.Settings.Save()

        Else
            FrenchToolStripMenuItem.CheckState = CheckState.Unchecked
        End If

        Application.Restart()
    End Sub

    ''' <summary>
    ''' Exports every log in ComboBox2 to xlsx by selecting each entry and calling
    ''' ExcelToolStripMenuItem_Click. The shared gefragt field is set to 0 before and after the
    ''' loop, so the batch and the next single export start from the same state.
    ''' </summary>
    Private Sub AlleInxlsxToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AlleInxlsxToolStripMenuItem.Click
        gefragt = 0

        ' Counts down from the last index: with 3 items it selects indices 2, 1 and 0. If the
        ' called handler removes the selected item, every index still to be visited stays in
        ' range.
        For i As Integer = ComboBox2.Items.Count To 1 Step -1
            ComboBox2.SelectedIndex = i - 1
            ' The EventArgs is passed both as sender and as e, so the handler must not depend on
            ' sender being the menu item.
            ExcelToolStripMenuItem_Click(e, e)
        Next
        gefragt = 0
    End Sub

    ''' <summary>
    ''' Closes every log on the device. After the confirmation and the prompt to enable data
    ''' transfer, it selects each ComboBox2 entry from last to first and calls Button2_Click_1. all
    ''' is 1 during the run and goes back to 0 afterwards, whether or not the user confirmed.
    ''' </summary>
    Private Sub AlleDateienSchließenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AlleDateienSchließenToolStripMenuItem.Click
        all = 1
        Dim msg As MsgBoxResult

        Select Case My.Settings.Sprache
            Case 0
                msg = MsgBox("Logdatei wird NUR vom Gerät gelöscht.", MsgBoxStyle.OkCancel)
            Case 1
                msg = MsgBox("File will only be deleted from tool.", MsgBoxStyle.OkCancel)
            Case 2
                msg = MsgBox("Le fichier seul sera supprimé de l'outil.", MsgBoxStyle.OkCancel)
        End Select
        ' Only OK connects and closes the logs; Cancel closes none.
        If msg = MsgBoxResult.Ok Then

            Select Case My.Settings.Sprache
                Case 0
                    MsgBox("Datentransfer am Gerät aktivieren!")
                    ' Label1 shows the connecting message; Update repaints it at once, because the
                    ' loop below blocks the UI thread until every log is handled.
                    Label1.Text = "Verbinde..."

                Case 1
                    MsgBox("Please activate datatransfer at the tool.")
                    Label1.Text = "Connection..."

                Case 2
                    MsgBox("Svp activer le transfert de données sur l'outil.")
                    Label1.Text = "Connexion..."

            End Select
            Label1.Visible = True
            Label1.Update()

            ' The count is read once before the loop: with 4 entries, indices 3, 2, 1 and 0 are
            ' selected even if Button2_Click_1 changes the list.
            Dim ditems As Integer = ComboBox2.Items.Count

            For i As Integer = ditems To 1 Step -1
                ComboBox2.SelectedIndex = i - 1
                Button2_Click_1(e, e)
            Next
        End If

        all = 0

    End Sub

    ''' <summary>
    ''' CSV version of the batch export, with gefragt reset the same way. Like the close batch, it
    ''' reads the item count once before the loop.
    ''' </summary>
    Private Sub AlleIncsvToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AlleIncsvToolStripMenuItem.Click
        Dim ditems As Integer = ComboBox2.Items.Count
        gefragt = 0

        For i As Integer = ditems To 1 Step -1
            ComboBox2.SelectedIndex = i - 1
            ExcelcsvToolStripMenuItem_Click(e, e)
        Next
        gefragt = 0
    End Sub
    ''' <summary>
    ''' Builds the port name from the number typed in TextBox1: "3" gives "COM3". The port's name is
    ''' set here, but this handler does not open it.
    ''' </summary>
    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        mySerialPort.PortName = "COM" + TextBox1.Text

    End Sub
    ''' <summary>
    ''' A double click in column 24 or 25 opens a Google Maps search in Internet Explorer. The
    ''' search joins the row's column 24 and column 25 values with a comma, and is skipped when
    ''' column 24 holds "NO DATA      ".
    ''' </summary>
    Private Sub TransparentDataGridView1_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles TransparentDataGridView1.CellDoubleClick
        If TransparentDataGridView1.CurrentCell.ColumnIndex = 24 Or TransparentDataGridView1.CurrentCell.ColumnIndex = 25 Then
            ' The comparison needs the exact text, trailing spaces included, so a marker without
            ' that padding still starts the browser.
            If Not TransparentDataGridView1.Item(24, TransparentDataGridView1.CurrentRow.Index).Value = "NO DATA      " Then
                ' For example, 48.1 in column 24 and 11.5 in column 25 give the query q=48.1,11.5.
                Process.Start("iexplore.exe", "http://www.google.com/maps/?q=" + TransparentDataGridView1.Item(24, TransparentDataGridView1.CurrentRow.Index).Value + "," + TransparentDataGridView1.Item(25, TransparentDataGridView1.CurrentRow.Index).Value)
            End If
        End If
    End Sub


End Class
