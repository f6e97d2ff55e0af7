''' <summary>
''' What the program does with the tools and logs it has stored.
''' </summary>
Public Class DatabaseTests

    ''' <summary>
    ''' Starts the program on a database holding an M tool with two logs and a B tool.
    ''' </summary>
    Private Shared Function Stored() As Ui
        Dim ui As New Ui()
        ui.Store("M123456", "LOG1.LOG", "Prüfung Halle 1", "satz", SatzRow(1), SatzRow(2))
        ui.Store("M123456", "LOG2.LOG", "Prüfung Halle 2", "satz", SatzRow(1))
        ui.Store("B123456", "LOG1.LOG", "Baustelle", "satzmad")
        ' The three Store calls come before Restart, so the form the tests drive is started on the
        ' database already holding both tools and all three logs.
        ui.Restart()
        Return ui
    End Function

    Friend Shared Function SatzRow(n As Integer) As String()
        ' Gives 23 values, all turned to strings by ToString; n also fills the last digit of the
        ' time, so it must be 1 to 9 for a valid time, e.g. n = 2 gives "10:00:02" and 102 as the
        ' seventh value.
        Return {n, n, "15.12.2026", "10:00:0" & n, "i.O.", "R", 100 + n, 100, "Nm", 30, 31, 100, 90, 110, "Nm", "5", "Max", "Prüf.", 31, "1.20", "14.50", "50", "30"}.Select(Function(v) v.ToString()).ToArray()
    End Function

    <Fact>
    Public Sub PickingAToolShowsItsDescriptionAndLogs()
        Using ui = Stored()
            ui.Pick("M123456")
            Assert.Equal("Beschreibung M123456", ui.Form.RichTextBox1.Text)
            Assert.Equal({"LOG1.LOG", "LOG2.LOG"}, ui.Form.ComboBox2.Items.Cast(Of String)())
            ui.Pick("B123456")
            Assert.Equal({"LOG1.LOG"}, ui.Form.ComboBox2.Items.Cast(Of String)())
            ' A grid scrolled to its last column is emptied for the next tool without a crash.
            ui.Pick("M123456", "LOG1.LOG")
            Dim grid = ui.Form.TransparentDataGridView1
            ' The current cell is put in the last column of the first row, so the grid is scrolled
            ' there when the next Pick empties it.
            ui.Run(Sub() grid.CurrentCell = grid(grid.Columns.Count - 1, 0))
            ui.Pick("B123456")
            ' Only B123456 is picked, with no log, so the grid is expected to have no columns at
            ' all, not merely no rows.
            Assert.Equal(0, grid.Columns.Count)
        End Using
    End Sub

    <Fact>
    Public Sub PickingALogShowsItsRemarkAndRecordsWithTheHeadersOfTheSavedLanguage()
        ' Each tuple holds the tool, its records table, the number of grid headers expected, the
        ' first header for languages 0 to 2, and one header per language that must appear; e.g.
        ' language 1 on the B tool must start with "ID." and contain "Latitude (GPS)".
        Dim families = {
            Tuple.Create("M123456", "satz", 23, {"Lfd.Nr.", "ID.", "Id."}, {"Frequenz (in Hz)", "Frequence (in Hz)", "Frequence (Hz)"}),
            Tuple.Create("B123456", "satzmad", 26, {"Lfd.Nr.", "ID.", "Id."}, {"Breite (GPS)", "Latitude (GPS)", "Latitude (Gps)"}),
            Tuple.Create("S123456", "satzmsd", 23, {"Lfd.Nr.", "ID.", "Id."}, {"Schieber", "Thread", "Filetage"}),
            Tuple.Create("H123456", "satzhem", 11, {"Lfd.Nr.", "ID.", "Id."}, {"Hübe", "Strokes", "Touches"}),
            Tuple.Create("X-Wrench", "satzstahlwille", 15, {"Lfd.Nr.", "ID.", "Id."}, {"Methode", "Method", "Méthode"})}
        Using ui As New Ui()
            For Each family In families
                Dim columns = ui.Query("PRAGMA table_info(" & family.Item2 & ")").Rows.Count
                ui.Store(family.Item1, "LOG1.LOG", "Bemerkung " & family.Item1, family.Item2, Enumerable.Range(1, columns - 1).Select(Function(i) i.ToString()).ToArray())
            Next
            ui.Restart()
            For Each family In families
                For language = 0 To 2
                    ' The language is set before Pick, so the headers are built in that language;
                    ' its value 0, 1 or 2 also indexes Item4 and Item5.
                    Ui.Settings.Sprache = language
                    ui.Pick(family.Item1, "LOG1.LOG")
                    Dim grid = ui.Form.TransparentDataGridView1
                    Dim headers = grid.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.HeaderText).ToArray()
                    Assert.Equal("Bemerkung " & family.Item1, ui.Form.RichTextBox2.Text)
                    Assert.Equal(1, grid.Rows.Count)
                    Assert.Equal(family.Item3, headers.Length)
                    Assert.Equal(family.Item4(language), headers(0))
                    Assert.Contains(family.Item5(language), headers)
                    ' Clearing the log selection makes the next Pick of the same tool and log a
                    ' new selection rather than the one already made.
                    ui.Run(Sub() ui.Form.ComboBox2.SelectedIndex = -1)
                Next
            Next
        End Using
    End Sub

    <Fact>
    Public Sub TheToolDescriptionEnteredIsStoredAndShown()
        Using ui = Stored()
            ui.Pick("M123456")
            ' The click is started with Begin and completed with Finish only after Answer has
            ' handled the Form2 dialog it opens, so the checks on the form run after the dialog is
            ' closed.
            Dim pressed = Ui.Begin(Sub() ui.Form.LogBeschreibungEingebenToolStripMenuItem.PerformClick())
            Ui.Answer(Of Form2)(Sub(dialog)
                                    Assert.Equal("Beschreibung M123456", dialog.RichTextBox1.Text)
                                    dialog.RichTextBox1.Text = "Schrauber Halle 3"
                                    dialog.Button1.PerformClick()
                                End Sub)
            Ui.Finish(pressed)
            Assert.Equal("Schrauber Halle 3", ui.Form.RichTextBox1.Text)
            ' The new description is checked in the tools table as well as on the form, so it has
            ' to be stored, not just shown.
            Assert.Equal("Schrauber Halle 3", ui.Query("SELECT Bezeichnung FROM tools WHERE Tool = 'M123456'").Rows(0)(0))
        End Using
    End Sub

    <Fact>
    Public Sub TheFileDescriptionEnteredIsStoredAndShown()
        Using ui = Stored()
            ui.Pick("M123456", "LOG2.LOG")
            Dim pressed = Ui.Begin(Sub() ui.Form.DateibeschreibungEingebenToolStripMenuItem.PerformClick())
            Ui.Answer(Of Form2)(Sub(dialog)
                                    Assert.Equal("Prüfung Halle 2", dialog.RichTextBox1.Text)
                                    dialog.RichTextBox1.Text = "Nachprüfung"
                                    dialog.Button1.PerformClick()
                                End Sub)
            Ui.Finish(pressed)
            Assert.Equal("Nachprüfung", ui.Form.RichTextBox2.Text)
            ' ORDER BY ID returns the logs in the order Stored wrote them: M's LOG1, M's LOG2,
            ' then B's LOG1; only the second remark may change.
            Assert.Equal({"Prüfung Halle 1", "Nachprüfung", "Baustelle"}, ui.Query("SELECT Bemerkung FROM logs ORDER BY ID").Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString()))
        End Using
    End Sub

    <Fact>
    Public Sub DeletingAFileFromTheDatabaseRemovesItAndItsRecords()
        Using ui = Stored()
            ui.Pick("M123456", "LOG1.LOG")
            Dim pressed = Ui.Begin(Sub() ui.Form.DateiAusDatenbankLöschenToolStripMenuItem.PerformClick())
            ' The message box must show this exact text, spelling included, before OK is pressed.
            Ui.Press("OK", shows:="Achtung der Datensatz wird unwiederuflich aus der Datenbank gelöscht.")
            Ui.Finish(pressed)
            Assert.Equal({"LOG2.LOG"}, ui.Form.ComboBox2.Items.Cast(Of String)())
            ' LOG1 held two records and LOG2 one, so one record is left in satz after the
            ' deletion, and the logs go from three to two.
            Assert.Equal(1L, ui.Query("SELECT COUNT(*) FROM satz").Rows(0)(0))
            Assert.Equal(2L, ui.Query("SELECT COUNT(*) FROM logs").Rows(0)(0))
        End Using
    End Sub

    <Fact>
    Public Sub TheLetterheadIsSavedAndCancelKeepsIt()
        Using ui As New Ui()
            ' The five values go to TextBox1 to TextBox5 in order and are expected back in Kopf1
            ' to Kopf5 in the same order.
            Dim letterhead = {"Werk Nord", "Hafenweg 2", "20457 Hamburg", "pruef@werk.example", "040 123"}
            Dim pressed = Ui.Begin(Sub() ui.Form.KopfdatenÄndernToolStripMenuItem.PerformClick())
            Ui.Answer(Of ChangeHeader)(Sub(dialog)
                                           ' These are the letterhead values shown before any
                                           ' change has been saved.
                                           Assert.Equal("Beispielwerk Werkzeuge GmbH & Co. KG", dialog.TextBox1.Text)
                                           Assert.Equal("Straße:", dialog.Label2.Text)
                                           dialog.TextBox1.Text = letterhead(0)
                                           dialog.TextBox2.Text = letterhead(1)
                                           dialog.TextBox3.Text = letterhead(2)
                                           dialog.TextBox4.Text = letterhead(3)
                                           dialog.TextBox5.Text = letterhead(4)
                                           dialog.Button1.PerformClick()
                                       End Sub)
            Ui.Finish(pressed)
            ' After the restart the settings are read again, so the check shows that the values
            ' were saved and not just held by the running form.
            ui.Restart()
            Assert.Equal(letterhead, {Ui.Settings.Kopf1, Ui.Settings.Kopf2, Ui.Settings.Kopf3, Ui.Settings.Kopf4, Ui.Settings.Kopf5})

            pressed = Ui.Begin(Sub() ui.Form.KopfdatenÄndernToolStripMenuItem.PerformClick())
            ' The dialog now starts with the saved values; TextBox1 is changed and Button2 is
            ' pressed, and Kopf1 must still hold the saved value afterwards.
            Ui.Answer(Of ChangeHeader)(Sub(dialog)
                                           Assert.Equal(letterhead(4), dialog.TextBox5.Text)
                                           dialog.TextBox1.Text = "Verworfen"
                                           dialog.Button2.PerformClick()
                                       End Sub)
            Ui.Finish(pressed)
            Assert.Equal(letterhead(0), Ui.Settings.Kopf1)
        End Using
    End Sub

End Class
