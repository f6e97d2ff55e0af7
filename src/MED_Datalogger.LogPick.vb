' Shows a chosen log when the selection in ComboBox2 changes. The tool named in ComboBox1 and the
' log named in ComboBox2 are looked up in the local SQLite file medlog.sqlite, the log's remark
' text goes into RichTextBox2, and its measurement rows fill TransparentDataGridView1. The steps
' run in a fixed order on one open connection: tool name to tool ID, then tool ID plus log name to
' remark text and log ID, then log ID to a query for that tool family. The first letter of the
' tool name picks both the table to read and a columnSet number, and My.Settings.Sprache picks the
' header names the columns get. Nothing happens while BackgroundWorker1 is busy.
Imports System.Data.SQLite

Partial Public Class MED_Datalogger
    Inherits Form

    ''' <summary>
    ''' Runs whenever ComboBox2's selected index changes, including when code changes it. It reads
    ''' ComboBox1.Text at that moment, so the tool must already be chosen in ComboBox1 for the
    ''' lookups to match. The result replaces what RichTextBox2 and the grid showed before, except
    ''' that the grid keeps its old table if loading or renaming fails.
    ''' </summary>
    Private Sub ComboBox2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox2.SelectedIndexChanged



        ' While BackgroundWorker1 runs, the whole body is skipped, so a selection made then leaves
        ' the text box, the grid and the database untouched by this handler.
        If BackgroundWorker1.IsBusy <> True Then
            ' The text box is hidden while it is emptied and shown again at once, so the remark
            ' area is blank before the queries start and stays blank if no remark is found.
            RichTextBox2.Visible = False
            RichTextBox2.Clear()
            RichTextBox2.Text = ""
            RichTextBox2.Visible = True
            ' These two strings feed the @tool and @name parameters of the queries below.
            Dim selectedtool, selectedlog As String

            ' The displayed Text is used rather than a selected item, so whatever string ComboBox1
            ' shows is matched exactly against the Tool column.
            selectedtool = ComboBox1.Text
            selectedlog = ComboBox2.Text
            ' The file name has no folder, so medlog.sqlite is resolved against the process's
            ' current directory. The one connection opened here serves every query in the handler
            ' and is closed at the end.
            Dim database As New SQLiteConnection("Data Source=medlog.sqlite;Version=3")
            database.Open()
            Dim sql As String
            ' Step one maps the tool name to its row in tools. Only the ID column of that row is
            ' used.
            sql = "SELECT * FROM tools WHERE Tool= @tool"
            Dim command As New SQLiteCommand(sql, database)
            ' Passing the name as a parameter keeps quotes or other special characters in a tool
            ' name from changing the SQL text.
            command.Parameters.AddWithValue("@tool", selectedtool)
            Dim result As SQLiteDataReader = command.ExecuteReader()
            Dim toolId As String = Nothing
            ' If several tools share the name, the ID of the last row read wins. If none match,
            ' toolId stays Nothing and the log lookups below find no rows for that tool.
            While result.Read()
                ' result("ID") is an Object and is converted to a String on assignment, so an ID
                ' of 7 is carried into the @tid parameters below as "7".
                toolId = result("ID")
            End While
            ' The reader is closed before the next command runs on the same connection and before
            ' the variable is reassigned.
            result.Close()
            ' Step two reads the remark text of the chosen log. The log is matched by both its
            ' name and the tool ID, so two tools that each have a log with the same name are kept
            ' apart.
            sql = "SELECT * FROM logs WHERE Name = @name AND TID = @tid"
            ' A new command object is built for each query, so parameters from the previous query
            ' do not carry over.
            command = New SQLiteCommand(sql, database)
            command.Parameters.AddWithValue("@name", selectedlog)
            command.Parameters.AddWithValue("@tid", toolId)
            result = command.ExecuteReader()
            ' The box is emptied again just before appending, so only the remarks of this lookup
            ' end up in it.
            RichTextBox2.Clear()
            ' Each matching row's Bemerkung is appended with no separator: remarks "A" and "B" on
            ' two matching rows show as "AB".
            While result.Read
                Try

                    ' A Bemerkung that is DBNull cannot be converted to String and throws. The
                    ' empty Catch skips that row, and the loop goes on with the next one.
                    RichTextBox2.AppendText(result("Bemerkung"))
                Catch ex As Exception

                End Try

            End While
            result.Close()

            ' The same lookup runs again to get the log's ID. As with the tool, the last matching
            ' row wins, and logId stays Nothing when no log matches.
            sql = "SELECT * FROM logs WHERE Name= @name AND TID = @tid"
            command = New SQLiteCommand(sql, database)
            command.Parameters.AddWithValue("@name", selectedlog)
            command.Parameters.AddWithValue("@tid", toolId)
            result = command.ExecuteReader()
            ' logId links the log to its measurement rows through the LID column that every table
            ' query below filters on.
            Dim logId As String = Nothing
            While result.Read
                logId = result("ID")
            End While
            result.Close()
            ' columnSet is declared without a value and so starts at 0. Each table block below
            ' sets it together with sql.
            Dim columnSet As Integer
            ' ComboBox1.Text(0) is the tool name's first character, and it alone chooses the
            ' table. "M" and "V" share the satz table and header block 1.
            If ComboBox1.Text(0) = "M" Or ComboBox1.Text(0) = "V" Then
                columnSet = 1
                ' Tools starting with "M" or "V" read from satz. Column names containing spaces,
                ' dots, slashes or parentheses must stay in square brackets for SQLite to accept
                ' them. columnSet 1 selects the header block that renames exactly these columns.
                sql = "SELECT [Lfd.Nr.], [Vorgangsnr.], Datum, Uhrzeit, Ergebnis, Drehrichtung, [Drehmoment Soll], [Drehmoment Ist], Einheit,  [Drehwinkel Soll (°)], [Drehwinkel Ist (°)], Enddrehmoment, [U. Grenzwert], [O. Grenzwert], Grenzwerteinheit, [+/- Toleranz (%)],Benutzer, Programm, [Ges. Drehwinkel (°)], [Schraubzeit (s)], [Spannung (in Volt)], [Frequenz (in Hz)], [Motortemperatur (in °C)] from satz WHERE LID = @lid"
            End If
            ' Tools starting with "B" or "A" read from satzmad. It has battery, IC temperature and
            ' GPS columns and no frequency column. columnSet 2 selects the matching header block.
            If ComboBox1.Text(0) = "B" Or ComboBox1.Text(0) = "A" Then
                ' The tests are separate If blocks, not ElseIf, but their letters do not overlap,
                ' so at most one of the first four blocks assigns sql and columnSet.
                columnSet = 2
                sql = "SELECT [Lfd.Nr.], [Vorgangsnr.], Datum, Uhrzeit, Ergebnis, Drehrichtung, [Drehmoment Soll], [Drehmoment Ist], Einheit,  [Drehwinkel Soll (°)], [Drehwinkel Ist (°)], Enddrehmoment, [U. Grenzwert], [O. Grenzwert], Grenzwerteinheit, [+/- Toleranz (%)],Benutzer, Programm, [Ges. Drehwinkel (°)], [Schraubzeit (s)], [Spannung (in Volt)], [Akkutemperatur (in °C)], [Motortemperatur (in °C)], [ICtemperatur (in °C)],[Breite (GPS)],[Länge (GPS)] from satzmad WHERE LID = @lid"
            End If

            ' Tools starting with "S" read from satzmsd. It has thread counts, mean and break
            ' torque, and no angle columns. columnSet 3 selects the matching header block.
            If ComboBox1.Text(0) = "S" Then
                columnSet = 3
                sql = "SELECT [Lfd.Nr.], [Vorgangsnr.], Datum, Uhrzeit, Ergebnis, Drehrichtung, [Gangzahl Soll], [Gangzahl Ist],[Durchschnittsdrehmoment],[Losbrechmoment], Einheit, [U. Grenzwert], [O. Grenzwert], Grenzwerteinheit,Benutzer,Schieber, [Schraubzeit (s)], [Spannung (in Volt)], [Akkutemperatur (in °C)], [Motortemperatur (in °C)], [ICtemperatur (in °C)],[Breite (GPS)],[Länge (GPS)] from satzmsd WHERE LID = @lid"
            End If

            ' Tools starting with "H" read from satzhem. It has type, serial number and stroke
            ' count columns. columnSet 4 selects the matching header block.
            If ComboBox1.Text(0) = "H" Then
                columnSet = 4
                ' This query returns 11 columns, the fewest of the table queries. Typ and
                ' Seriennummer come between Uhrzeit and Ergebnis, so the grid shows them in that
                ' position.
                sql = "SELECT [Lfd.Nr.], [Vorgangsnr.], Datum, Uhrzeit,Typ, Seriennummer ,Ergebnis, [Drehmoment Soll], [Drehmoment Ist], Einheit, Hübe from satzhem WHERE LID = @lid"
            End If


            ' Any other first letter reads from satzstahlwille with columnSet 0. For example, a tool
            ' named "X1" lands here, while "M1" takes the satz query above.
            If ComboBox1.Text(0) <> "A" And ComboBox1.Text(0) <> "B" And ComboBox1.Text(0) <> "H" And ComboBox1.Text(0) <> "V" And ComboBox1.Text(0) <> "M" And ComboBox1.Text(0) <> "S" And ComboBox1.Text(0) <> "" Then
                ' The condition excludes exactly the six letters handled above, so each tool name
                ' whose first character is not one of them falls into this block alone.
                columnSet = 0
                ' satzstahlwille has no Vorgangsnr. column but has separate plus and minus
                ' tolerances for torque and angle. That makes 15 columns in all, matching the 15
                ' renames in header block 0.
                sql = "SELECT [Lfd.Nr.], [Datum], [Uhrzeit],[Ergebnis], [Drehmoment Soll], [Drehmoment Ist] ,[+ Toleranz Drehmoment],[- Toleranz Drehmoment],[Einheit], [Drehwinkel Soll (°)], [Drehwinkel Ist (°)],[+ Toleranz Drehwinkel (°)],[- Toleranz Drehwinkel (°)], [Modus], [Methode] from satzstahlwille WHERE LID = @lid"
            End If

            ' The adapter runs the chosen query on the connection that is already open. Fill then
            ' leaves that connection open, and the Close after the Try shuts it.
            Dim da As New SQLiteDataAdapter(sql, database)
            ' logId is Nothing when no log matched. The query then returns no rows, but Fill still
            ' creates the columns, so the renames still find them and the grid shows headers only.
            da.SelectCommand.Parameters.AddWithValue("@lid", logId)
            ' A new DataTable is built on every selection, so the grid is bound to a fresh table
            ' rather than to one holding the previous log's columns.
            Dim dt As New DataTable()
            Try
                ' The grid is made visible before anything in the Try can fail. It therefore shows
                ' even when Fill or a rename throws, still bound to its previous table.
                TransparentDataGridView1.Visible = True

                ' Fill names each DataTable column after the result column without its square
                ' brackets: [Lfd.Nr.] becomes "Lfd.Nr." and [Drehwinkel Soll (°)] becomes
                ' "Drehwinkel Soll (°)". Those are the keys the header blocks look up.
                da.Fill(dt)
                ' columnSet must agree with the query chosen above. Every name looked up in a block
                ' has to be a column of that query. Otherwise dt.Columns returns Nothing, setting
                ' ColumnName throws, and the Catch skips binding, leaving the grid on its previous
                ' table.
                Select Case (columnSet)

                    ' Header block 0 belongs to the satzstahlwille query and renames all 15 of its
                    ' columns in each language.
                    Case 0


                        ' Sprache picks the header language: 0 keeps the German database names, 1
                        ' gives English and 2 gives French. Any other value matches no Case, so
                        ' the columns keep the names Fill gave them and binding still goes ahead.
                        Select Case My.Settings.Sprache
                            Case 0
                                ' Renaming a column to its own name changes nothing shown, but the
                                ' lookup still needs the column to exist, so a missing column
                                ' stops binding under Sprache 0 as well.
                                dt.Columns("Lfd.Nr.").ColumnName = "Lfd.Nr."
                                dt.Columns("Datum").ColumnName = "Datum"
                                dt.Columns("Uhrzeit").ColumnName = "Uhrzeit"
                                dt.Columns("Ergebnis").ColumnName = "Ergebnis"
                                dt.Columns("Drehmoment Soll").ColumnName = "Drehmoment Soll"
                                dt.Columns("Drehmoment Ist").ColumnName = "Drehmoment Ist"
                                dt.Columns("+ Toleranz Drehmoment").ColumnName = "+ Toleranz Drehmoment"
                                dt.Columns("- Toleranz Drehmoment").ColumnName = "- Toleranz Drehmoment"
                                dt.Columns("Einheit").ColumnName = "Einheit"
                                dt.Columns("Drehwinkel Soll (°)").ColumnName = "Drehwinkel Soll (°)"
                                dt.Columns("Drehwinkel Ist (°)").ColumnName = "Drehwinkel Ist (°)"
                                dt.Columns("+ Toleranz Drehwinkel (°)").ColumnName = "+ Toleranz Drehwinkel (°)"
                                dt.Columns("- Toleranz Drehwinkel (°)").ColumnName = "- Toleranz Drehwinkel (°)"
                                dt.Columns("Modus").ColumnName = "Modus"
                                dt.Columns("Methode").ColumnName = "Methode"
                            ' Each new name must differ from every other column's current name in
                            ' the table, including columns not yet renamed. A clash throws
                            ' DuplicateNameException, and the Catch skips binding.
                            Case 1
                                ' Example: with Sprache 1, the column Fill named "Lfd.Nr." is
                                ' shown as "ID.".
                                dt.Columns("Lfd.Nr.").ColumnName = "ID."
                                dt.Columns("Datum").ColumnName = "Date"
                                dt.Columns("Uhrzeit").ColumnName = "Time"
                                dt.Columns("Ergebnis").ColumnName = "Result"
                                dt.Columns("Drehmoment Soll").ColumnName = "Set Torque"
                                dt.Columns("Drehmoment Ist").ColumnName = "Actual Torque"
                                dt.Columns("+ Toleranz Drehmoment").ColumnName = "+ Torque Tolerance"
                                dt.Columns("- Toleranz Drehmoment").ColumnName = "- Torque Tolerance"
                                dt.Columns("Einheit").ColumnName = "Unit"
                                dt.Columns("Drehwinkel Soll (°)").ColumnName = "Set Angle (°)"
                                dt.Columns("Drehwinkel Ist (°)").ColumnName = "Actual Angle (°)"
                                dt.Columns("+ Toleranz Drehwinkel (°)").ColumnName = "+ Angle Tolerance (°)"
                                dt.Columns("- Toleranz Drehwinkel (°)").ColumnName = "- Angle Tolerance (°)"
                                dt.Columns("Modus").ColumnName = "Mode"
                                dt.Columns("Methode").ColumnName = "Method"
                            ' Renamed columns keep their data and position; only the ColumnName
                            ' the grid binds to changes.
                            Case 2
                                dt.Columns("Lfd.Nr.").ColumnName = "Id."
                                dt.Columns("Datum").ColumnName = "Date"
                                dt.Columns("Uhrzeit").ColumnName = "Heure"
                                dt.Columns("Ergebnis").ColumnName = "Résultat"
                                dt.Columns("Drehmoment Soll").ColumnName = "Paramétrer le couple cible"
                                dt.Columns("Drehmoment Ist").ColumnName = "Couple actuel"
                                dt.Columns("+ Toleranz Drehmoment").ColumnName = "Tolérance couple +"
                                dt.Columns("- Toleranz Drehmoment").ColumnName = "Tolérance couple -"
                                dt.Columns("Einheit").ColumnName = "Unité"
                                dt.Columns("Drehwinkel Soll (°)").ColumnName = "Paramétrer l'angle cible"
                                dt.Columns("Drehwinkel Ist (°)").ColumnName = "Angle actuel (°)"
                                dt.Columns("+ Toleranz Drehwinkel (°)").ColumnName = "Tolérance angle +"
                                dt.Columns("- Toleranz Drehwinkel (°)").ColumnName = "Tolérance angle -"
                                dt.Columns("Modus").ColumnName = "Mode"
                                dt.Columns("Methode").ColumnName = "Méthode"
                        End Select


                    ' Header block 1 belongs to the satz query for M and V tools and renames all
                    ' 23 of its columns in each language.
                    Case 1

                        Select Case My.Settings.Sprache
                            Case 0

                                dt.Columns("Lfd.Nr.").ColumnName = "Lfd.Nr."
                                dt.Columns("Vorgangsnr.").ColumnName = "Vorgangsnr."
                                dt.Columns("Datum").ColumnName = "Datum"
                                dt.Columns("Uhrzeit").ColumnName = "Uhrzeit"
                                dt.Columns("Ergebnis").ColumnName = "Ergebnis"
                                dt.Columns("Drehrichtung").ColumnName = "Drehrichtung"
                                dt.Columns("Drehmoment Soll").ColumnName = "Drehmoment Soll"
                                dt.Columns("Drehmoment Ist").ColumnName = "Drehmoment Ist"
                                dt.Columns("Einheit").ColumnName = "Einheit"
                                dt.Columns("Drehwinkel Soll (°)").ColumnName = "Drehwinkel Soll (°)"
                                dt.Columns("Drehwinkel Ist (°)").ColumnName = "Drehwinkel Ist (°)"
                                dt.Columns("Enddrehmoment").ColumnName = "Enddrehmoment"
                                dt.Columns("U. Grenzwert").ColumnName = "U. Grenzwert"
                                dt.Columns("O. Grenzwert").ColumnName = "O. Grenzwert"
                                dt.Columns("Grenzwerteinheit").ColumnName = "Grenzwerteinheit"
                                dt.Columns("+/- Toleranz (%)").ColumnName = "+/- Toleranz (%)"
                                dt.Columns("Benutzer").ColumnName = "Benutzer"
                                dt.Columns("Programm").ColumnName = "Programm"
                                dt.Columns("Ges. Drehwinkel (°)").ColumnName = "Ges. Drehwinkel (°)"
                                dt.Columns("Schraubzeit (s)").ColumnName = "Schraubzeit (s)"
                                dt.Columns("Spannung (in Volt)").ColumnName = "Spannung (in Volt)"
                                ' Only block 1 renames Frequenz (in Hz), since only the satz query
                                ' returns it.
                                dt.Columns("Frequenz (in Hz)").ColumnName = "Frequenz (in Hz)"
                                dt.Columns("Motortemperatur (in °C)").ColumnName = "Motortemperatur (in °C)"

                            Case 1
                                dt.Columns("Lfd.Nr.").ColumnName = "ID."
                                ' Example: under Sprache 1, "Vorgangsnr." becomes "Bolt-ID." and,
                                ' further down, "Benutzer" becomes "Operator".
                                dt.Columns("Vorgangsnr.").ColumnName = "Bolt-ID."
                                dt.Columns("Datum").ColumnName = "Date"
                                dt.Columns("Uhrzeit").ColumnName = "Time"
                                dt.Columns("Ergebnis").ColumnName = "Result"
                                dt.Columns("Drehrichtung").ColumnName = "Direction"
                                dt.Columns("Drehmoment Soll").ColumnName = "Set Torque"
                                dt.Columns("Drehmoment Ist").ColumnName = "Actual Torque"
                                dt.Columns("Einheit").ColumnName = "Unit"
                                dt.Columns("Drehwinkel Soll (°)").ColumnName = "Set Angle (°)"
                                dt.Columns("Drehwinkel Ist (°)").ColumnName = "Actual Angle (°)"
                                dt.Columns("Enddrehmoment").ColumnName = "Final Torque"
                                dt.Columns("U. Grenzwert").ColumnName = "Lo. Limit"
                                dt.Columns("O. Grenzwert").ColumnName = "Up. Limit"
                                dt.Columns("Grenzwerteinheit").ColumnName = "Limit unit"
                                dt.Columns("+/- Toleranz (%)").ColumnName = "+/- Tolerance (%)"
                                dt.Columns("Benutzer").ColumnName = "Operator"
                                dt.Columns("Programm").ColumnName = "Program"
                                dt.Columns("Ges. Drehwinkel (°)").ColumnName = "Total Angle (°)"
                                dt.Columns("Schraubzeit (s)").ColumnName = "Cycle Time (s)"
                                dt.Columns("Spannung (in Volt)").ColumnName = "Voltage"
                                dt.Columns("Frequenz (in Hz)").ColumnName = "Frequence (in Hz)"
                                dt.Columns("Motortemperatur (in °C)").ColumnName = "Motortemperature (in °C)"
                            Case 2
                                dt.Columns("Lfd.Nr.").ColumnName = "Id."
                                dt.Columns("Vorgangsnr.").ColumnName = "Id.Vis"
                                dt.Columns("Datum").ColumnName = "Date"
                                dt.Columns("Uhrzeit").ColumnName = "Heure"
                                dt.Columns("Ergebnis").ColumnName = "Résultat"
                                dt.Columns("Drehrichtung").ColumnName = "Sens (rotation)"
                                dt.Columns("Drehmoment Soll").ColumnName = "Paramétrer le couple cible"
                                dt.Columns("Drehmoment Ist").ColumnName = "Couple actuel"
                                dt.Columns("Einheit").ColumnName = "Unité"
                                dt.Columns("Drehwinkel Soll (°)").ColumnName = "Paramétrer l'angle cible"
                                dt.Columns("Drehwinkel Ist (°)").ColumnName = "Angle actuel (°)"
                                dt.Columns("Enddrehmoment").ColumnName = "couple final"
                                dt.Columns("U. Grenzwert").ColumnName = "Limite basse"
                                dt.Columns("O. Grenzwert").ColumnName = "Limite haute"
                                dt.Columns("Grenzwerteinheit").ColumnName = "Unité de la limite"
                                dt.Columns("+/- Toleranz (%)").ColumnName = "tolérance +/- (%)"
                                dt.Columns("Benutzer").ColumnName = "Opérateur"
                                dt.Columns("Programm").ColumnName = "Programme"
                                dt.Columns("Ges. Drehwinkel (°)").ColumnName = "Angle final (°)"
                                dt.Columns("Schraubzeit (s)").ColumnName = "Temps de cycle (s)"
                                dt.Columns("Spannung (in Volt)").ColumnName = "Tension"
                                dt.Columns("Frequenz (in Hz)").ColumnName = "Frequence (Hz)"
                                dt.Columns("Motortemperatur (in °C)").ColumnName = "Température moteur (°C)"
                        End Select

                    ' Header block 2 belongs to the satzmad query for B and A tools and renames
                    ' all 26 of its columns: those of block 1 without Frequenz, plus
                    ' Akkutemperatur, ICtemperatur and the two GPS columns.
                    Case 2

                        Select Case My.Settings.Sprache
                            Case 0
                                dt.Columns("Lfd.Nr.").ColumnName = "Lfd.Nr."
                                dt.Columns("Vorgangsnr.").ColumnName = "Vorgangsnr."
                                dt.Columns("Datum").ColumnName = "Datum"
                                dt.Columns("Uhrzeit").ColumnName = "Uhrzeit"
                                dt.Columns("Ergebnis").ColumnName = "Ergebnis"
                                dt.Columns("Drehrichtung").ColumnName = "Drehrichtung"
                                dt.Columns("Drehmoment Soll").ColumnName = "Drehmoment Soll"
                                dt.Columns("Drehmoment Ist").ColumnName = "Drehmoment Ist"
                                dt.Columns("Einheit").ColumnName = "Einheit"
                                dt.Columns("Drehwinkel Soll (°)").ColumnName = "Drehwinkel Soll (°)"
                                dt.Columns("Drehwinkel Ist (°)").ColumnName = "Drehwinkel Ist (°)"
                                dt.Columns("Enddrehmoment").ColumnName = "Enddrehmoment"
                                dt.Columns("U. Grenzwert").ColumnName = "U. Grenzwert"
                                dt.Columns("O. Grenzwert").ColumnName = "O. Grenzwert"
                                dt.Columns("Grenzwerteinheit").ColumnName = "Grenzwerteinheit"
                                dt.Columns("+/- Toleranz (%)").ColumnName = "+/- Toleranz (%)"
                                dt.Columns("Benutzer").ColumnName = "Benutzer"
                                dt.Columns("Programm").ColumnName = "Programm"
                                dt.Columns("Ges. Drehwinkel (°)").ColumnName = "Ges. Drehwinkel (°)"
                                dt.Columns("Schraubzeit (s)").ColumnName = "Schraubzeit (s)"
                                dt.Columns("Spannung (in Volt)").ColumnName = "Spannung (in Volt)"
                                dt.Columns("Motortemperatur (in °C)").ColumnName = "Motortemperatur (in °C)"
                                dt.Columns("Akkutemperatur (in °C)").ColumnName = "Akkutemperatur (in °C)"
                                dt.Columns("ICtemperatur (in °C)").ColumnName = "ICtemperatur (in °C)"
                                dt.Columns("Breite (GPS)").ColumnName = "Breite (GPS)"
                                dt.Columns("Länge (GPS)").ColumnName = "Länge (GPS)"
                            ' Example: under Sprache 1, "Breite (GPS)" and "Länge (GPS)" show as
                            ' "Latitude (GPS)" and "Longitude (GPS)".
                            Case 1
                                dt.Columns("Lfd.Nr.").ColumnName = "ID."
                                dt.Columns("Vorgangsnr.").ColumnName = "Bolt-ID."
                                dt.Columns("Datum").ColumnName = "Date"
                                dt.Columns("Uhrzeit").ColumnName = "Time"
                                dt.Columns("Ergebnis").ColumnName = "Result"
                                dt.Columns("Drehrichtung").ColumnName = "Direction"
                                dt.Columns("Drehmoment Soll").ColumnName = "Set Torque"
                                dt.Columns("Drehmoment Ist").ColumnName = "Actual Torque"
                                dt.Columns("Einheit").ColumnName = "Unit"
                                dt.Columns("Drehwinkel Soll (°)").ColumnName = "Set Angle (°)"
                                dt.Columns("Drehwinkel Ist (°)").ColumnName = "Actual Angle (°)"
                                dt.Columns("Enddrehmoment").ColumnName = "Final Torque"
                                dt.Columns("U. Grenzwert").ColumnName = "Lo. Limit"
                                dt.Columns("O. Grenzwert").ColumnName = "Up. Limit"
                                dt.Columns("Grenzwerteinheit").ColumnName = "Limit unit"
                                dt.Columns("+/- Toleranz (%)").ColumnName = "+/- Tolerance (%)"
                                dt.Columns("Benutzer").ColumnName = "Operator"
                                dt.Columns("Programm").ColumnName = "Program"
                                dt.Columns("Ges. Drehwinkel (°)").ColumnName = "Total Angle (°)"
                                dt.Columns("Schraubzeit (s)").ColumnName = "Cycle Time (s)"
                                dt.Columns("Spannung (in Volt)").ColumnName = "Voltage"
                                dt.Columns("Motortemperatur (in °C)").ColumnName = "Motortemperature (in °C)"
                                dt.Columns("Akkutemperatur (in °C)").ColumnName = "Batterytemperature (in °C)"
                                dt.Columns("ICtemperatur (in °C)").ColumnName = "ICtemperature (in °C)"
                                dt.Columns("Breite (GPS)").ColumnName = "Latitude (GPS)"
                                dt.Columns("Länge (GPS)").ColumnName = "Longitude (GPS)"
                            Case 2
                                dt.Columns("Lfd.Nr.").ColumnName = "Id."
                                dt.Columns("Vorgangsnr.").ColumnName = "Id.Vis"
                                dt.Columns("Datum").ColumnName = "Date"
                                dt.Columns("Uhrzeit").ColumnName = "Heure"
                                dt.Columns("Ergebnis").ColumnName = "Résultat"
                                dt.Columns("Drehrichtung").ColumnName = "Sens (rotation)"
                                dt.Columns("Drehmoment Soll").ColumnName = "Paramétrer le couple cible"
                                dt.Columns("Drehmoment Ist").ColumnName = "Couple actuel"
                                dt.Columns("Einheit").ColumnName = "Unité"
                                dt.Columns("Drehwinkel Soll (°)").ColumnName = "Paramétrer l'angle cible"
                                dt.Columns("Drehwinkel Ist (°)").ColumnName = "Angle actuel (°)"
                                dt.Columns("Enddrehmoment").ColumnName = "couple final"
                                dt.Columns("U. Grenzwert").ColumnName = "Limite basse"
                                dt.Columns("O. Grenzwert").ColumnName = "Limite haute"
                                dt.Columns("Grenzwerteinheit").ColumnName = "Unité de la limite"
                                dt.Columns("+/- Toleranz (%)").ColumnName = "tolérance +/- (%)"
                                dt.Columns("Benutzer").ColumnName = "Opérateur"
                                dt.Columns("Programm").ColumnName = "Programme"
                                dt.Columns("Ges. Drehwinkel (°)").ColumnName = "Angle final (°)"
                                ' The French names "Temps de cycle (s) " and "Longitude (Gps) "
                                ' end in a space that is part of the column name. Any code that
                                ' looks these columns up by name must include that space.
                                dt.Columns("Schraubzeit (s)").ColumnName = "Temps de cycle (s) "
                                dt.Columns("Spannung (in Volt)").ColumnName = "Tension"
                                dt.Columns("Motortemperatur (in °C)").ColumnName = "Température moteur (°C)"
                                dt.Columns("Akkutemperatur (in °C)").ColumnName = "température batterie (°C)"
                                dt.Columns("ICtemperatur (in °C)").ColumnName = "Température IC (°C)"
                                dt.Columns("Breite (GPS)").ColumnName = "Latitude (Gps)"
                                dt.Columns("Länge (GPS)").ColumnName = "Longitude (Gps) "
                        End Select

                    ' Header block 3 belongs to the satzmsd query for S tools. It renames all 23
                    ' columns, but in a different order than the SELECT lists them. Renaming goes
                    ' by name, so the grid still shows the columns in query order.
                    Case 3


                        Select Case My.Settings.Sprache
                            Case 0

                                dt.Columns("Lfd.Nr.").ColumnName = "Lfd.Nr."
                                dt.Columns("Vorgangsnr.").ColumnName = "Vorgangsnr."
                                dt.Columns("Datum").ColumnName = "Datum"
                                dt.Columns("Uhrzeit").ColumnName = "Uhrzeit"
                                dt.Columns("Ergebnis").ColumnName = "Ergebnis"
                                dt.Columns("Drehrichtung").ColumnName = "Drehrichtung"
                                dt.Columns("Einheit").ColumnName = "Einheit"
                                dt.Columns("U. Grenzwert").ColumnName = "U. Grenzwert"
                                dt.Columns("O. Grenzwert").ColumnName = "O. Grenzwert"
                                dt.Columns("Grenzwerteinheit").ColumnName = "Grenzwerteinheit"
                                dt.Columns("Benutzer").ColumnName = "Benutzer"
                                dt.Columns("Schraubzeit (s)").ColumnName = "Schraubzeit (s)"
                                dt.Columns("Spannung (in Volt)").ColumnName = "Spannung (in Volt)"
                                dt.Columns("Motortemperatur (in °C)").ColumnName = "Motortemperatur (in °C)"
                                dt.Columns("Akkutemperatur (in °C)").ColumnName = "Akkutemperatur (in °C)"
                                dt.Columns("ICtemperatur (in °C)").ColumnName = "ICtemperatur (in °C)"
                                dt.Columns("Breite (GPS)").ColumnName = "Breite (GPS)"
                                dt.Columns("Länge (GPS)").ColumnName = "Länge (GPS)"
                                dt.Columns("Gangzahl Soll").ColumnName = "Gangzahl Soll"
                                dt.Columns("Gangzahl Ist").ColumnName = "Gangzahl Ist"
                                dt.Columns("Durchschnittsdrehmoment").ColumnName = "Durchschnittsdrehmoment"
                                dt.Columns("Losbrechmoment").ColumnName = "Losbrechmoment"
                                dt.Columns("Schieber").ColumnName = "Schieber"
                            Case 1
                                dt.Columns("Lfd.Nr.").ColumnName = "ID."
                                dt.Columns("Vorgangsnr.").ColumnName = "Bolt-ID."
                                dt.Columns("Datum").ColumnName = "Date"
                                dt.Columns("Uhrzeit").ColumnName = "Time"
                                dt.Columns("Ergebnis").ColumnName = "Result"
                                dt.Columns("Drehrichtung").ColumnName = "Direction"
                                dt.Columns("Einheit").ColumnName = "Unit"
                                dt.Columns("U. Grenzwert").ColumnName = "Lo. Limit"
                                dt.Columns("O. Grenzwert").ColumnName = "Up. Limit"
                                dt.Columns("Grenzwerteinheit").ColumnName = "Limit unit"
                                dt.Columns("Benutzer").ColumnName = "Operator"
                                dt.Columns("Schraubzeit (s)").ColumnName = "Cycle Time (s)"
                                dt.Columns("Spannung (in Volt)").ColumnName = "Voltage"
                                dt.Columns("Motortemperatur (in °C)").ColumnName = "Motortemperature (in °C)"
                                dt.Columns("Akkutemperatur (in °C)").ColumnName = "Batterytemperature (in °C)"
                                dt.Columns("ICtemperatur (in °C)").ColumnName = "ICtemperature (in °C)"
                                dt.Columns("Breite (GPS)").ColumnName = "Latitude (GPS)"
                                dt.Columns("Länge (GPS)").ColumnName = "Longitude (GPS)"
                                ' Example: under Sprache 1, "Gangzahl Soll" shows as "Set Thread",
                                ' and "Losbrechmoment" shows as "Breaktorque".
                                dt.Columns("Gangzahl Soll").ColumnName = "Set Thread"
                                dt.Columns("Gangzahl Ist").ColumnName = "Actual Thread"
                                dt.Columns("Durchschnittsdrehmoment").ColumnName = "Meantorque"
                                dt.Columns("Losbrechmoment").ColumnName = "Breaktorque"
                                dt.Columns("Schieber").ColumnName = "Thread"
                            Case 2
                                dt.Columns("Lfd.Nr.").ColumnName = "Id."
                                dt.Columns("Vorgangsnr.").ColumnName = "Id.Vis"
                                dt.Columns("Datum").ColumnName = "Date"
                                dt.Columns("Uhrzeit").ColumnName = "Heure"
                                dt.Columns("Ergebnis").ColumnName = "Résultat"
                                dt.Columns("Drehrichtung").ColumnName = "Sens (rotation)"
                                dt.Columns("Einheit").ColumnName = "Unité"
                                dt.Columns("U. Grenzwert").ColumnName = "Limite basse"
                                dt.Columns("O. Grenzwert").ColumnName = "Limite haute"
                                dt.Columns("Grenzwerteinheit").ColumnName = "Unité de la limite"
                                dt.Columns("Benutzer").ColumnName = "Opérateur"
                                ' As in block 2, "Temps de cycle (s) " and "Longitude (Gps) " keep
                                ' a trailing space in the name.
                                dt.Columns("Schraubzeit (s)").ColumnName = "Temps de cycle (s) "
                                dt.Columns("Spannung (in Volt)").ColumnName = "Tension"
                                dt.Columns("Motortemperatur (in °C)").ColumnName = "Température moteur (°C)"
                                dt.Columns("Akkutemperatur (in °C)").ColumnName = "température batterie (°C)"
                                dt.Columns("ICtemperatur (in °C)").ColumnName = "Température IC (°C)"
                                dt.Columns("Breite (GPS)").ColumnName = "Latitude (Gps)"
                                dt.Columns("Länge (GPS)").ColumnName = "Longitude (Gps) "
                                dt.Columns("Gangzahl Soll").ColumnName = "Paramétrer le filetage"
                                dt.Columns("Gangzahl Ist").ColumnName = "Filetage actuel "
                                dt.Columns("Durchschnittsdrehmoment").ColumnName = "Couple moyen"
                                dt.Columns("Losbrechmoment").ColumnName = "Couple de décollement"
                                dt.Columns("Schieber").ColumnName = "Filetage"
                        End Select

                    ' Header block 4 belongs to the satzhem query for H tools and renames its 11
                    ' columns. That query has no Drehrichtung or angle columns, so none are looked
                    ' up here.
                    Case 4
                        Select Case My.Settings.Sprache
                            Case 0
                                dt.Columns("Lfd.Nr.").ColumnName = "Lfd.Nr."
                                dt.Columns("Vorgangsnr.").ColumnName = "Vorgangsnr."
                                dt.Columns("Datum").ColumnName = "Datum"
                                dt.Columns("Uhrzeit").ColumnName = "Uhrzeit"
                                dt.Columns("Ergebnis").ColumnName = "Ergebnis"
                                dt.Columns("Drehmoment Soll").ColumnName = "Drehmoment Soll"
                                dt.Columns("Drehmoment Ist").ColumnName = "Drehmoment Ist"
                                dt.Columns("Einheit").ColumnName = "Einheit"
                                dt.Columns("Typ").ColumnName = "Typ"
                                dt.Columns("Seriennummer").ColumnName = "Seriennummer"
                                dt.Columns("Hübe").ColumnName = "Hübe"
                            Case 1
                                dt.Columns("Lfd.Nr.").ColumnName = "ID."
                                dt.Columns("Vorgangsnr.").ColumnName = "Bolt-ID."
                                dt.Columns("Datum").ColumnName = "Date"
                                dt.Columns("Uhrzeit").ColumnName = "Time"
                                dt.Columns("Ergebnis").ColumnName = "Result"
                                dt.Columns("Drehmoment Soll").ColumnName = "Set Torque"
                                dt.Columns("Drehmoment Ist").ColumnName = "Actual Torque"
                                dt.Columns("Einheit").ColumnName = "Unit"
                                dt.Columns("Typ").ColumnName = "Type"
                                dt.Columns("Seriennummer").ColumnName = "Serial"
                                dt.Columns("Hübe").ColumnName = "Strokes"
                            Case 2
                                dt.Columns("Lfd.Nr.").ColumnName = "Id."
                                dt.Columns("Vorgangsnr.").ColumnName = "Id.Vis"
                                dt.Columns("Datum").ColumnName = "Date"
                                dt.Columns("Uhrzeit").ColumnName = "Heure"
                                dt.Columns("Ergebnis").ColumnName = "Résultat"
                                dt.Columns("Drehmoment Soll").ColumnName = "Paramétrer le couple cible"
                                dt.Columns("Drehmoment Ist").ColumnName = "Couple actuel"
                                dt.Columns("Einheit").ColumnName = "Unité"
                                dt.Columns("Typ").ColumnName = "Type"
                                dt.Columns("Seriennummer").ColumnName = "Série"
                                dt.Columns("Hübe").ColumnName = "Touches"
                        End Select
                End Select
                ' This is reached only when Fill and every rename in the chosen block succeeded.
                ' The grid then takes the new table with the renamed column names.
                TransparentDataGridView1.DataSource = dt

            Catch ex As Exception

            End Try

            ' The connection opened at the start is closed here, after the Try, whether or not the
            ' grid was rebound.
            database.Close()
        End If
    End Sub

End Class
