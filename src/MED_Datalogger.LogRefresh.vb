' Loads one named log of one tool from the local SQLite file into the form. The log's remark text
' goes into RichTextBox2 and its records into TransparentDataGridView1. The tool name is first
' turned into a tool ID, then the log name and that ID into a log ID, and that log ID filters the
' record table. The first character of the tool name picks which record table and column list are
' read and which heading set the grid gets. The language setting then picks German, English or
' French headings within that set. ComboBox1 and ComboBox2 are set to the two names along the way,
' and a single connection, opened at the start and shared by every query, is closed after the grid
' step.
Imports GemBox.Spreadsheet
Imports System.Data.SQLite
Partial Public Class MED_Datalogger
    Inherits Form

    ''' <summary>
    ''' Takes a log name and a tool name and returns nothing; the results land in the form's
    ''' controls. The tool name must not be empty, because the table choice reads the first
    ''' character of ComboBox1.Text, which is set from it, and that read is outside any Try. A tool
    ''' or log name that matches no row still runs through every step, with the missing ID left as
    ''' Nothing.
    ''' </summary>
    Private Sub RefreshLog(Logname As String, Toolname As String)

        ' Heading set for the grid: 1 for names starting with M or V, 2 for A or B, 3 for S, 4 for
        ' H, and 0 for any other first character. For a non-empty tool name exactly one branch
        ' below assigns it, so its default value never decides a case by itself.
        Dim columnSet As Integer
        ' The family choice below reads ComboBox1.Text, not Toolname, so this assignment has to
        ' come first.
        ComboBox1.Text = Toolname
        ' ComboBox2 only displays the log name; the queries below use the Logname argument, not
        ' this text.
        ComboBox2.Text = Logname

        ' One connection serves the tool lookup, both log queries and the record adapter, so each
        ' reader must be closed before the next command runs on it. The data source is a relative
        ' file name, so the process's current directory decides which database file is opened.
        Dim db2 As New SQLiteConnection("Data Source=medlog.sqlite;Version=3")
        db2.Open()
        Dim query As String
        ' The tool name is bound as a parameter, so quotes or other SQL characters in it are
        ' matched literally and not parsed as SQL.
        query = "SELECT * FROM tools WHERE Tool= @tool"
        Dim comm2 As New SQLiteCommand(query, db2)
        ' The same name also goes into ComboBox1 above, so the displayed text and the looked-up
        ' tool always agree.
        comm2.Parameters.AddWithValue("@tool", Toolname)
        Dim readert As SQLiteDataReader = comm2.ExecuteReader
        ' If several tools share the name, the last row read supplies toolId. If none matches,
        ' toolId stays Nothing.
        Dim toolId As String = Nothing
        While readert.Read
            toolId = readert("ID")
        End While
        ' Closed before comm3 runs, because the connection is shared.
        readert.Close()
        ' Remarks come from every log row with this name and this tool ID, not only from the one
        ' whose ID is used for the records below.
        query = "SELECT * FROM logs WHERE Name = @name AND TID = @tid"
        Dim comm3 As New SQLiteCommand(query, db2)
        comm3.Parameters.AddWithValue("@name", Logname)
        ' When the tool lookup found nothing, toolId is Nothing here, and both log queries run
        ' with that value unchanged.
        comm3.Parameters.AddWithValue("@tid", toolId)
        Dim readerkl As SQLiteDataReader = comm3.ExecuteReader
        ' Cleared first so that a refresh replaces the old remarks instead of adding to them; when
        ' no row matches, the box stays empty.
        RichTextBox2.Clear()
        While readerkl.Read
            ' Each row's remark is appended directly, with no separator, so two matching rows with
            ' remarks "ab" and "cd" show "abcd". The Try wraps one row at a time: a remark that
            ' cannot be turned into text is skipped, and the loop goes on with the next row.
            Try

                RichTextBox2.AppendText(readerkl("Bemerkung"))
            Catch ex As Exception

            End Try

        End While
        ' Closing here frees the connection for the log ID query that follows.
        readerkl.Close()
        ' Matched on name and tool ID like the remarks, so same-named logs of other tools are
        ' never shown.
        query = "SELECT * FROM logs WHERE Name= @name AND TID = @tid"
        Dim comm4 As New SQLiteCommand(query, db2)
        comm4.Parameters.AddWithValue("@name", Logname)
        comm4.Parameters.AddWithValue("@tid", toolId)
        Dim readerl As SQLiteDataReader = comm4.ExecuteReader
        ' As with toolId, the last matching row supplies LogId, and it stays Nothing when no log
        ' matches. That value then filters the record query, so only records of this one log are
        ' read.
        Dim LogId As String = Nothing
        While readerl.Read
            LogId = readerl("ID")
        End While
        ' Closed before the data adapter reuses the connection.
        readerl.Close()
        ' The first character of the tool name picks the record table and the heading set in
        ' columnSet. The tests are separate Ifs, not ElseIf, but each letter satisfies at most one,
        ' so their order does not matter. For example, "S12" starts with "S", so columnSet = 3 and
        ' rows come from satzmsd.
        If ComboBox1.Text(0) = "M" Or ComboBox1.Text(0) = "V" Then
            ' Family 1 covers tool names starting with M or V.
            columnSet = 1
            ' Reads from satz. Fill takes the DataTable's column names from this result set, so
            ' bracketed names such as [Lfd.Nr.] arrive without the brackets. Every column the
            ' columnSet 1 rename block asks for must stay in this list. If one is dropped, the
            ' lookup by name in that block finds no column and throws, and the grid is not
            ' updated.
            query = "SELECT [Lfd.Nr.], [Vorgangsnr.], Datum, Uhrzeit, Ergebnis, Drehrichtung, [Drehmoment Soll], [Drehmoment Ist], Einheit, " &
                          " [Drehwinkel Soll (°)], [Drehwinkel Ist (°)], Enddrehmoment, [U. Grenzwert], [O. Grenzwert]," &
                          " Grenzwerteinheit, [+/- Toleranz (%)],Benutzer, Programm, [Ges. Drehwinkel (°)], [Schraubzeit (s)]," &
                          " [Spannung (in Volt)], [Frequenz (in Hz)], [Motortemperatur (in °C)] from satz WHERE LID = @lid"
        End If
        If ComboBox1.Text(0) = "B" Or ComboBox1.Text(0) = "A" Then
            ' Family 2 covers tool names starting with B or A.
            columnSet = 2


            ' Reads from satzmad. It keeps family 1's leading columns but drops Frequenz and adds
            ' battery temperature, IC temperature and GPS latitude and longitude. The columnSet 2
            ' block renames each of these 26 columns, so both lists must change together.
            query = "SELECT [Lfd.Nr.], [Vorgangsnr.], Datum, Uhrzeit, Ergebnis, Drehrichtung, [Drehmoment Soll], [Drehmoment Ist], Einheit, " &
                          " [Drehwinkel Soll (°)], [Drehwinkel Ist (°)], Enddrehmoment, [U. Grenzwert], [O. Grenzwert]," &
                          " Grenzwerteinheit, [+/- Toleranz (%)],Benutzer, Programm, [Ges. Drehwinkel (°)], [Schraubzeit (s)]," &
                          " [Spannung (in Volt)], [Akkutemperatur (in °C)], [Motortemperatur (in °C)], [ICtemperatur (in °C)]," &
                          "[Breite (GPS)],[Länge (GPS)] from satzmad WHERE LID = @lid"
        End If
        If ComboBox1.Text(0) = "S" Then
            ' Family 3 covers tool names starting with S.
            columnSet = 3
            ' Reads from satzmsd, the set that differs most. The columns headed in English as Set
            ' Thread, Actual Thread, Meantorque, Breaktorque and Thread replace the set and actual
            ' torque and angle columns, and there is no Programm or tolerance column.
            query = "SELECT [Lfd.Nr.], [Vorgangsnr.], Datum, Uhrzeit, Ergebnis, Drehrichtung, [Gangzahl Soll], [Gangzahl Ist]," &
                          "[Durchschnittsdrehmoment],[Losbrechmoment], Einheit, [U. Grenzwert], [O. Grenzwert], Grenzwerteinheit," &
                          "Benutzer,Schieber, [Schraubzeit (s)]," &
                          " [Spannung (in Volt)], [Akkutemperatur (in °C)], [Motortemperatur (in °C)], [ICtemperatur (in °C)]," &
                          "[Breite (GPS)],[Länge (GPS)] from satzmsd WHERE LID = @lid"
        End If
        If ComboBox1.Text(0) = "H" Then
            ' Family 4 covers tool names starting with H.
            columnSet = 4


            ' Reads from satzhem, the only set with Typ, Seriennummer and Hübe. It has no rotation
            ' direction, angle or limit columns.
            query = "SELECT [Lfd.Nr.], [Vorgangsnr.], Datum, Uhrzeit, Typ, Seriennummer,Ergebnis, [Drehmoment Soll], " &
                          "[Drehmoment Ist], Einheit, " &
                          " Hübe from satzhem WHERE LID = @lid"
        End If
        If Not (ComboBox1.Text(0) = "A" Or ComboBox1.Text(0) = "B" Or ComboBox1.Text(0) = "H" Or ComboBox1.Text(0) = "V" Or ComboBox1.Text(0) = "M" Or ComboBox1.Text(0) = "S" Or ComboBox1.Text(0) = "") Then
            ' Fallback for any first character not tested above. For example, "D5" gives columnSet
            ' 0 and rows from satzstahlwille. This set selects neither Vorgangsnr. nor
            ' Drehrichtung, so its rename block must not refer to them.
            columnSet = 0
            query = "SELECT [Lfd.Nr.], [Datum], [Uhrzeit],[Ergebnis], [Drehmoment Soll], [Drehmoment Ist] ," &
                      "[+ Toleranz Drehmoment],[- Toleranz Drehmoment],[Einheit], [Drehwinkel Soll (°)], [Drehwinkel Ist (°)]," &
                      "[+ Toleranz Drehwinkel (°)],[- Toleranz Drehwinkel (°)], [Modus], [Methode] from satzstahlwille WHERE LID = @lid"
        End If

        ' The adapter runs on the still-open connection. At this point query holds the statement
        ' from the one family branch that matched.
        Dim sda As New SQLiteDataAdapter(query, db2)
        ' LogId comes from the name and tool ID lookup above.
        sda.SelectCommand.Parameters.AddWithValue("@lid", LogId)
        ' Fill creates this table's columns in the order of the SELECT list. Renaming them later
        ' changes only their headings, never their order.
        Dim dbdataset As New DataTable()

        ' Fill and every rename share this one Try. Any failure in them skips the grid assignment,
        ' so the grid keeps whatever it showed before.
        Try
            ' Made visible before Fill, so the grid shows even when Fill or a rename fails; in
            ' that case it still shows its previous data.
            TransparentDataGridView1.Visible = True
            ' Loads only the rows whose LID equals LogId, filtered by the bound parameter rather
            ' than by text pasted into the query.
            sda.Fill(dbdataset)
            ' Dispatches on the family chosen above. Each Case renames exactly the columns its own
            ' query selects, using the DataTable's current names as keys.
            Select Case columnSet
                Case 0
                    ' Sprache 0 gives German headings, which are the database names themselves, 1
                    ' gives English and 2 French. Any other value matches no Case, so the German
                    ' names stay.
                    Select Case My.Settings.Sprache
                        Case 0
                            ' Under Sprache 0 each column is renamed to its current name. That
                            ' changes no heading, but it still throws if the column is missing, so
                            ' a query and rename list that drift apart fail in every language, not
                            ' only in English or French.
                            dbdataset.Columns("Lfd.Nr.").ColumnName = "Lfd.Nr."
                            dbdataset.Columns("Datum").ColumnName = "Datum"
                            dbdataset.Columns("Uhrzeit").ColumnName = "Uhrzeit"
                            dbdataset.Columns("Ergebnis").ColumnName = "Ergebnis"
                            dbdataset.Columns("Drehmoment Soll").ColumnName = "Drehmoment Soll"
                            dbdataset.Columns("Drehmoment Ist").ColumnName = "Drehmoment Ist"
                            dbdataset.Columns("+ Toleranz Drehmoment").ColumnName = "+ Toleranz Drehmoment"
                            dbdataset.Columns("- Toleranz Drehmoment").ColumnName = "- Toleranz Drehmoment"
                            dbdataset.Columns("Einheit").ColumnName = "Einheit"
                            dbdataset.Columns("Drehwinkel Soll (°)").ColumnName = "Drehwinkel Soll (°)"
                            dbdataset.Columns("Drehwinkel Ist (°)").ColumnName = "Drehwinkel Ist (°)"
                            dbdataset.Columns("+ Toleranz Drehwinkel (°)").ColumnName = "+ Toleranz Drehwinkel (°)"
                            dbdataset.Columns("- Toleranz Drehwinkel (°)").ColumnName = "- Toleranz Drehwinkel (°)"
                            dbdataset.Columns("Modus").ColumnName = "Modus"
                            dbdataset.Columns("Methode").ColumnName = "Methode"
                        ' ColumnName must stay unique within one DataTable. A translated heading
                        ' that equals another column's current name therefore throws, which
                        ' cancels the grid update for that refresh.
                        Case 1
                            dbdataset.Columns("Lfd.Nr.").ColumnName = "ID."
                            dbdataset.Columns("Datum").ColumnName = "Date"
                            dbdataset.Columns("Uhrzeit").ColumnName = "Time"
                            dbdataset.Columns("Ergebnis").ColumnName = "Result"
                            dbdataset.Columns("Drehmoment Soll").ColumnName = "Set Torque"
                            dbdataset.Columns("Drehmoment Ist").ColumnName = "Actual Torque"
                            dbdataset.Columns("+ Toleranz Drehmoment").ColumnName = "+ Torque Tolerance"
                            dbdataset.Columns("- Toleranz Drehmoment").ColumnName = "- Torque Tolerance"
                            dbdataset.Columns("Einheit").ColumnName = "Unit"
                            dbdataset.Columns("Drehwinkel Soll (°)").ColumnName = "Set Angle (°)"
                            dbdataset.Columns("Drehwinkel Ist (°)").ColumnName = "Actual Angle (°)"
                            dbdataset.Columns("+ Toleranz Drehwinkel (°)").ColumnName = "+ Angle Tolerance (°)"
                            dbdataset.Columns("- Toleranz Drehwinkel (°)").ColumnName = "- Angle Tolerance (°)"
                            dbdataset.Columns("Modus").ColumnName = "Mode"
                            dbdataset.Columns("Methode").ColumnName = "Method"
                        ' Some French headings reuse English spellings such as "Date" and "Mode".
                        ' Headings only need to be unique within one table, not different from
                        ' other languages.
                        Case 2
                            dbdataset.Columns("Lfd.Nr.").ColumnName = "Id."
                            dbdataset.Columns("Datum").ColumnName = "Date"
                            dbdataset.Columns("Uhrzeit").ColumnName = "Heure"
                            dbdataset.Columns("Ergebnis").ColumnName = "Résultat"
                            dbdataset.Columns("Drehmoment Soll").ColumnName = "Paramétrer le couple cible"
                            dbdataset.Columns("Drehmoment Ist").ColumnName = "Couple actuel"
                            dbdataset.Columns("+ Toleranz Drehmoment").ColumnName = "Tolérance couple +"
                            dbdataset.Columns("- Toleranz Drehmoment").ColumnName = "Tolérance couple -"
                            dbdataset.Columns("Einheit").ColumnName = "Unité"
                            dbdataset.Columns("Drehwinkel Soll (°)").ColumnName = "Paramétrer l'angle cible"
                            dbdataset.Columns("Drehwinkel Ist (°)").ColumnName = "Angle actuel (°)"
                            dbdataset.Columns("+ Toleranz Drehwinkel (°)").ColumnName = "Tolérance angle +"
                            dbdataset.Columns("- Toleranz Drehwinkel (°)").ColumnName = "Tolérance angle -"
                            dbdataset.Columns("Modus").ColumnName = "Mode"
                            dbdataset.Columns("Methode").ColumnName = "Méthode"
                    End Select
                ' Family 1, the M and V tools: the 23 columns read from satz, including Frequenz,
                ' which no other set selects.
                Case 1
                    Select Case My.Settings.Sprache
                        ' Identity renames like those for set 0, but this list also covers
                        ' Vorgangsnr., Drehrichtung and the limit and tolerance columns that set 0
                        ' does not select.
                        Case 0
                            dbdataset.Columns("Lfd.Nr.").ColumnName = "Lfd.Nr."
                            dbdataset.Columns("Vorgangsnr.").ColumnName = "Vorgangsnr."
                            dbdataset.Columns("Datum").ColumnName = "Datum"
                            dbdataset.Columns("Uhrzeit").ColumnName = "Uhrzeit"
                            dbdataset.Columns("Ergebnis").ColumnName = "Ergebnis"
                            dbdataset.Columns("Drehrichtung").ColumnName = "Drehrichtung"
                            dbdataset.Columns("Drehmoment Soll").ColumnName = "Drehmoment Soll"
                            dbdataset.Columns("Drehmoment Ist").ColumnName = "Drehmoment Ist"
                            dbdataset.Columns("Einheit").ColumnName = "Einheit"
                            dbdataset.Columns("Drehwinkel Soll (°)").ColumnName = "Drehwinkel Soll (°)"
                            dbdataset.Columns("Drehwinkel Ist (°)").ColumnName = "Drehwinkel Ist (°)"
                            dbdataset.Columns("Enddrehmoment").ColumnName = "Enddrehmoment"
                            dbdataset.Columns("U. Grenzwert").ColumnName = "U. Grenzwert"
                            dbdataset.Columns("O. Grenzwert").ColumnName = "O. Grenzwert"
                            dbdataset.Columns("Grenzwerteinheit").ColumnName = "Grenzwerteinheit"
                            dbdataset.Columns("+/- Toleranz (%)").ColumnName = "+/- Toleranz (%)"
                            dbdataset.Columns("Benutzer").ColumnName = "Benutzer"
                            dbdataset.Columns("Programm").ColumnName = "Programm"
                            dbdataset.Columns("Ges. Drehwinkel (°)").ColumnName = "Ges. Drehwinkel (°)"
                            dbdataset.Columns("Schraubzeit (s)").ColumnName = "Schraubzeit (s)"
                            dbdataset.Columns("Spannung (in Volt)").ColumnName = "Spannung (in Volt)"
                            dbdataset.Columns("Frequenz (in Hz)").ColumnName = "Frequenz (in Hz)"
                            dbdataset.Columns("Motortemperatur (in °C)").ColumnName = "Motortemperatur (in °C)"
                        ' In English, Lfd.Nr. becomes "ID." and Vorgangsnr. becomes "Bolt-ID.", so
                        ' the two number columns keep distinct headings.
                        Case 1
                            dbdataset.Columns("Lfd.Nr.").ColumnName = "ID."
                            dbdataset.Columns("Vorgangsnr.").ColumnName = "Bolt-ID."
                            dbdataset.Columns("Datum").ColumnName = "Date"
                            dbdataset.Columns("Uhrzeit").ColumnName = "Time"
                            dbdataset.Columns("Ergebnis").ColumnName = "Result"
                            dbdataset.Columns("Drehrichtung").ColumnName = "Direction"
                            dbdataset.Columns("Drehmoment Soll").ColumnName = "Set Torque"
                            dbdataset.Columns("Drehmoment Ist").ColumnName = "Actual Torque"
                            dbdataset.Columns("Einheit").ColumnName = "Unit"
                            dbdataset.Columns("Drehwinkel Soll (°)").ColumnName = "Set Angle (°)"
                            dbdataset.Columns("Drehwinkel Ist (°)").ColumnName = "Actual Angle (°)"
                            dbdataset.Columns("Enddrehmoment").ColumnName = "Final Torque"
                            dbdataset.Columns("U. Grenzwert").ColumnName = "Lo. Limit"
                            dbdataset.Columns("O. Grenzwert").ColumnName = "Up. Limit"
                            dbdataset.Columns("Grenzwerteinheit").ColumnName = "Limit unit"
                            dbdataset.Columns("+/- Toleranz (%)").ColumnName = "+/- Tolerance (%)"
                            dbdataset.Columns("Benutzer").ColumnName = "Operator"
                            dbdataset.Columns("Programm").ColumnName = "Program"
                            dbdataset.Columns("Ges. Drehwinkel (°)").ColumnName = "Total Angle (°)"
                            dbdataset.Columns("Schraubzeit (s)").ColumnName = "Cycle Time (s)"
                            dbdataset.Columns("Spannung (in Volt)").ColumnName = "Voltage"
                            dbdataset.Columns("Frequenz (in Hz)").ColumnName = "Frequence (in Hz)"
                            dbdataset.Columns("Motortemperatur (in °C)").ColumnName = "Motortemperature (in °C)"
                        ' The French headings for this set match those for set 2 wherever the
                        ' columns are shared, so both tool families read the same way.
                        Case 2
                            dbdataset.Columns("Lfd.Nr.").ColumnName = "Id."
                            dbdataset.Columns("Vorgangsnr.").ColumnName = "Id.Vis"
                            dbdataset.Columns("Datum").ColumnName = "Date"
                            dbdataset.Columns("Uhrzeit").ColumnName = "Heure"
                            dbdataset.Columns("Ergebnis").ColumnName = "Résultat"
                            dbdataset.Columns("Drehrichtung").ColumnName = "Sens (rotation)"
                            dbdataset.Columns("Drehmoment Soll").ColumnName = "Paramétrer le couple cible"
                            dbdataset.Columns("Drehmoment Ist").ColumnName = "Couple actuel"
                            dbdataset.Columns("Einheit").ColumnName = "Unité"
                            dbdataset.Columns("Drehwinkel Soll (°)").ColumnName = "Paramétrer l'angle cible"
                            dbdataset.Columns("Drehwinkel Ist (°)").ColumnName = "Angle actuel (°)"
                            dbdataset.Columns("Enddrehmoment").ColumnName = "couple final"
                            dbdataset.Columns("U. Grenzwert").ColumnName = "Limite basse"
                            dbdataset.Columns("O. Grenzwert").ColumnName = "Limite haute"
                            dbdataset.Columns("Grenzwerteinheit").ColumnName = "Unité de la limite"
                            dbdataset.Columns("+/- Toleranz (%)").ColumnName = "tolérance +/- (%)"
                            dbdataset.Columns("Benutzer").ColumnName = "Opérateur"
                            dbdataset.Columns("Programm").ColumnName = "Programme"
                            dbdataset.Columns("Ges. Drehwinkel (°)").ColumnName = "Angle final (°)"
                            dbdataset.Columns("Schraubzeit (s)").ColumnName = "Temps de cycle (s)"
                            dbdataset.Columns("Spannung (in Volt)").ColumnName = "Tension"
                            dbdataset.Columns("Frequenz (in Hz)").ColumnName = "Frequence (Hz)"
                            dbdataset.Columns("Motortemperatur (in °C)").ColumnName = "Température moteur (°C)"
                    End Select
                ' Family 2, the A and B tools: the 26 columns from satzmad. The order of renames
                ' inside a block does not matter, because no new heading equals a column name that
                ' is still waiting to be renamed.
                Case 2
                    Select Case My.Settings.Sprache
                        ' Compared with set 1, this block drops Frequenz and adds the battery
                        ' temperature, IC temperature and two GPS columns that the satzmad query
                        ' selects.
                        Case 0
                            dbdataset.Columns("Lfd.Nr.").ColumnName = "Lfd.Nr."
                            dbdataset.Columns("Vorgangsnr.").ColumnName = "Vorgangsnr."
                            dbdataset.Columns("Datum").ColumnName = "Datum"
                            dbdataset.Columns("Uhrzeit").ColumnName = "Uhrzeit"
                            dbdataset.Columns("Ergebnis").ColumnName = "Ergebnis"
                            dbdataset.Columns("Drehrichtung").ColumnName = "Drehrichtung"
                            dbdataset.Columns("Drehmoment Soll").ColumnName = "Drehmoment Soll"
                            dbdataset.Columns("Drehmoment Ist").ColumnName = "Drehmoment Ist"
                            dbdataset.Columns("Einheit").ColumnName = "Einheit"
                            dbdataset.Columns("Drehwinkel Soll (°)").ColumnName = "Drehwinkel Soll (°)"
                            dbdataset.Columns("Drehwinkel Ist (°)").ColumnName = "Drehwinkel Ist (°)"
                            dbdataset.Columns("Enddrehmoment").ColumnName = "Enddrehmoment"
                            dbdataset.Columns("U. Grenzwert").ColumnName = "U. Grenzwert"
                            dbdataset.Columns("O. Grenzwert").ColumnName = "O. Grenzwert"
                            dbdataset.Columns("Grenzwerteinheit").ColumnName = "Grenzwerteinheit"
                            dbdataset.Columns("+/- Toleranz (%)").ColumnName = "+/- Toleranz (%)"
                            dbdataset.Columns("Benutzer").ColumnName = "Benutzer"
                            dbdataset.Columns("Programm").ColumnName = "Programm"
                            dbdataset.Columns("Ges. Drehwinkel (°)").ColumnName = "Ges. Drehwinkel (°)"
                            dbdataset.Columns("Schraubzeit (s)").ColumnName = "Schraubzeit (s)"
                            dbdataset.Columns("Spannung (in Volt)").ColumnName = "Spannung (in Volt)"
                            dbdataset.Columns("Motortemperatur (in °C)").ColumnName = "Motortemperatur (in °C)"
                            dbdataset.Columns("Akkutemperatur (in °C)").ColumnName = "Akkutemperatur (in °C)"
                            dbdataset.Columns("ICtemperatur (in °C)").ColumnName = "ICtemperatur (in °C)"
                            dbdataset.Columns("Breite (GPS)").ColumnName = "Breite (GPS)"
                            dbdataset.Columns("Länge (GPS)").ColumnName = "Länge (GPS)"
                        ' English headings for the shared columns are the same strings as in set
                        ' 1; only the extra temperature and GPS columns are new.
                        Case 1
                            dbdataset.Columns("Lfd.Nr.").ColumnName = "ID."
                            dbdataset.Columns("Vorgangsnr.").ColumnName = "Bolt-ID."
                            dbdataset.Columns("Datum").ColumnName = "Date"
                            dbdataset.Columns("Uhrzeit").ColumnName = "Time"
                            dbdataset.Columns("Ergebnis").ColumnName = "Result"
                            dbdataset.Columns("Drehrichtung").ColumnName = "Direction"
                            dbdataset.Columns("Drehmoment Soll").ColumnName = "Set Torque"
                            dbdataset.Columns("Drehmoment Ist").ColumnName = "Actual Torque"
                            dbdataset.Columns("Einheit").ColumnName = "Unit"
                            dbdataset.Columns("Drehwinkel Soll (°)").ColumnName = "Set Angle (°)"
                            dbdataset.Columns("Drehwinkel Ist (°)").ColumnName = "Actual Angle (°)"
                            dbdataset.Columns("Enddrehmoment").ColumnName = "Final Torque"
                            dbdataset.Columns("U. Grenzwert").ColumnName = "Lo. Limit"
                            dbdataset.Columns("O. Grenzwert").ColumnName = "Up. Limit"
                            dbdataset.Columns("Grenzwerteinheit").ColumnName = "Limit unit"
                            dbdataset.Columns("+/- Toleranz (%)").ColumnName = "+/- Tolerance (%)"
                            dbdataset.Columns("Benutzer").ColumnName = "Operator"
                            dbdataset.Columns("Programm").ColumnName = "Program"
                            dbdataset.Columns("Ges. Drehwinkel (°)").ColumnName = "Total Angle (°)"
                            dbdataset.Columns("Schraubzeit (s)").ColumnName = "Cycle Time (s)"
                            dbdataset.Columns("Spannung (in Volt)").ColumnName = "Voltage"
                            dbdataset.Columns("Motortemperatur (in °C)").ColumnName = "Motortemperature (in °C)"
                            dbdataset.Columns("Akkutemperatur (in °C)").ColumnName = "Batterytemperature (in °C)"
                            dbdataset.Columns("ICtemperatur (in °C)").ColumnName = "ICtemperature (in °C)"
                            dbdataset.Columns("Breite (GPS)").ColumnName = "Latitude (GPS)"
                            dbdataset.Columns("Länge (GPS)").ColumnName = "Longitude (GPS)"
                        ' French headings for the shared columns are the same strings as in set 1;
                        ' the four extra columns get their own French names here.
                        Case 2
                            dbdataset.Columns("Lfd.Nr.").ColumnName = "Id."
                            dbdataset.Columns("Vorgangsnr.").ColumnName = "Id.Vis"
                            dbdataset.Columns("Datum").ColumnName = "Date"
                            dbdataset.Columns("Uhrzeit").ColumnName = "Heure"
                            dbdataset.Columns("Ergebnis").ColumnName = "Résultat"
                            dbdataset.Columns("Drehrichtung").ColumnName = "Sens (rotation)"
                            dbdataset.Columns("Drehmoment Soll").ColumnName = "Paramétrer le couple cible"
                            dbdataset.Columns("Drehmoment Ist").ColumnName = "Couple actuel"
                            dbdataset.Columns("Einheit").ColumnName = "Unité"
                            dbdataset.Columns("Drehwinkel Soll (°)").ColumnName = "Paramétrer l'angle cible"
                            dbdataset.Columns("Drehwinkel Ist (°)").ColumnName = "Angle actuel (°)"
                            dbdataset.Columns("Enddrehmoment").ColumnName = "couple final"
                            dbdataset.Columns("U. Grenzwert").ColumnName = "Limite basse"
                            dbdataset.Columns("O. Grenzwert").ColumnName = "Limite haute"
                            dbdataset.Columns("Grenzwerteinheit").ColumnName = "Unité de la limite"
                            dbdataset.Columns("+/- Toleranz (%)").ColumnName = "tolérance +/- (%)"
                            dbdataset.Columns("Benutzer").ColumnName = "Opérateur"
                            dbdataset.Columns("Programm").ColumnName = "Programme"
                            dbdataset.Columns("Ges. Drehwinkel (°)").ColumnName = "Angle final (°)"
                            dbdataset.Columns("Schraubzeit (s)").ColumnName = "Temps de cycle (s) "
                            dbdataset.Columns("Spannung (in Volt)").ColumnName = "Tension"
                            dbdataset.Columns("Motortemperatur (in °C)").ColumnName = "Température moteur (°C)"
                            dbdataset.Columns("Akkutemperatur (in °C)").ColumnName = "température batterie (°C)"
                            dbdataset.Columns("ICtemperatur (in °C)").ColumnName = "Température IC (°C)"
                            dbdataset.Columns("Breite (GPS)").ColumnName = "Latitude (Gps)"
                            dbdataset.Columns("Länge (GPS)").ColumnName = "Longitude (Gps) "
                    End Select
                ' Family 3, the S tools: 23 columns from satzmsd. The renames follow a different
                ' order from the SELECT list, which is harmless, because each lookup is by name
                ' and the grid keeps the query's column order.
                Case 3
                    Select Case My.Settings.Sprache
                        ' This block has no entries for Drehmoment Soll, Drehmoment Ist or the
                        ' angle columns, matching their absence from the satzmsd query.
                        Case 0
                            dbdataset.Columns("Lfd.Nr.").ColumnName = "Lfd.Nr."
                            dbdataset.Columns("Vorgangsnr.").ColumnName = "Vorgangsnr."
                            dbdataset.Columns("Datum").ColumnName = "Datum"
                            dbdataset.Columns("Uhrzeit").ColumnName = "Uhrzeit"
                            dbdataset.Columns("Ergebnis").ColumnName = "Ergebnis"
                            dbdataset.Columns("Drehrichtung").ColumnName = "Drehrichtung"
                            dbdataset.Columns("Einheit").ColumnName = "Einheit"
                            dbdataset.Columns("U. Grenzwert").ColumnName = "U. Grenzwert"
                            dbdataset.Columns("O. Grenzwert").ColumnName = "O. Grenzwert"
                            dbdataset.Columns("Grenzwerteinheit").ColumnName = "Grenzwerteinheit"
                            dbdataset.Columns("Benutzer").ColumnName = "Benutzer"
                            dbdataset.Columns("Schraubzeit (s)").ColumnName = "Schraubzeit (s)"
                            dbdataset.Columns("Spannung (in Volt)").ColumnName = "Spannung (in Volt)"
                            dbdataset.Columns("Motortemperatur (in °C)").ColumnName = "Motortemperatur (in °C)"
                            dbdataset.Columns("Akkutemperatur (in °C)").ColumnName = "Akkutemperatur (in °C)"
                            dbdataset.Columns("ICtemperatur (in °C)").ColumnName = "ICtemperatur (in °C)"
                            dbdataset.Columns("Breite (GPS)").ColumnName = "Breite (GPS)"
                            dbdataset.Columns("Länge (GPS)").ColumnName = "Länge (GPS)"
                            dbdataset.Columns("Gangzahl Soll").ColumnName = "Gangzahl Soll"
                            dbdataset.Columns("Gangzahl Ist").ColumnName = "Gangzahl Ist"
                            dbdataset.Columns("Durchschnittsdrehmoment").ColumnName = "Durchschnittsdrehmoment"
                            dbdataset.Columns("Losbrechmoment").ColumnName = "Losbrechmoment"
                            dbdataset.Columns("Schieber").ColumnName = "Schieber"
                        ' The five satzmsd-only columns are renamed last, after the columns this
                        ' set shares with the others.
                        Case 1
                            dbdataset.Columns("Lfd.Nr.").ColumnName = "ID."
                            dbdataset.Columns("Vorgangsnr.").ColumnName = "Bolt-ID."
                            dbdataset.Columns("Datum").ColumnName = "Date"
                            dbdataset.Columns("Uhrzeit").ColumnName = "Time"
                            dbdataset.Columns("Ergebnis").ColumnName = "Result"
                            dbdataset.Columns("Drehrichtung").ColumnName = "Direction"
                            dbdataset.Columns("Einheit").ColumnName = "Unit"
                            dbdataset.Columns("U. Grenzwert").ColumnName = "Lo. Limit"
                            dbdataset.Columns("O. Grenzwert").ColumnName = "Up. Limit"
                            dbdataset.Columns("Grenzwerteinheit").ColumnName = "Limit unit"
                            dbdataset.Columns("Benutzer").ColumnName = "Operator"
                            dbdataset.Columns("Schraubzeit (s)").ColumnName = "Cycle Time (s)"
                            dbdataset.Columns("Spannung (in Volt)").ColumnName = "Voltage"
                            dbdataset.Columns("Motortemperatur (in °C)").ColumnName = "Motortemperature (in °C)"
                            dbdataset.Columns("Akkutemperatur (in °C)").ColumnName = "Batterytemperature (in °C)"
                            dbdataset.Columns("ICtemperatur (in °C)").ColumnName = "ICtemperature (in °C)"
                            dbdataset.Columns("Breite (GPS)").ColumnName = "Latitude (GPS)"
                            dbdataset.Columns("Länge (GPS)").ColumnName = "Longitude (GPS)"
                            dbdataset.Columns("Gangzahl Soll").ColumnName = "Set Thread"
                            dbdataset.Columns("Gangzahl Ist").ColumnName = "Actual Thread"
                            dbdataset.Columns("Durchschnittsdrehmoment").ColumnName = "Meantorque"
                            dbdataset.Columns("Losbrechmoment").ColumnName = "Breaktorque"
                            dbdataset.Columns("Schieber").ColumnName = "Thread"
                        ' French headings for the shared columns are the same strings as in set 2;
                        ' only the five satzmsd-only columns are new.
                        Case 2
                            dbdataset.Columns("Lfd.Nr.").ColumnName = "Id."
                            dbdataset.Columns("Vorgangsnr.").ColumnName = "Id.Vis"
                            dbdataset.Columns("Datum").ColumnName = "Date"
                            dbdataset.Columns("Uhrzeit").ColumnName = "Heure"
                            dbdataset.Columns("Ergebnis").ColumnName = "Résultat"
                            dbdataset.Columns("Drehrichtung").ColumnName = "Sens (rotation)"
                            dbdataset.Columns("Einheit").ColumnName = "Unité"
                            dbdataset.Columns("U. Grenzwert").ColumnName = "Limite basse"
                            dbdataset.Columns("O. Grenzwert").ColumnName = "Limite haute"
                            dbdataset.Columns("Grenzwerteinheit").ColumnName = "Unité de la limite"
                            dbdataset.Columns("Benutzer").ColumnName = "Opérateur"
                            dbdataset.Columns("Schraubzeit (s)").ColumnName = "Temps de cycle (s) "
                            dbdataset.Columns("Spannung (in Volt)").ColumnName = "Tension"
                            dbdataset.Columns("Motortemperatur (in °C)").ColumnName = "Température moteur (°C)"
                            dbdataset.Columns("Akkutemperatur (in °C)").ColumnName = "température batterie (°C)"
                            dbdataset.Columns("ICtemperatur (in °C)").ColumnName = "Température IC (°C)"
                            dbdataset.Columns("Breite (GPS)").ColumnName = "Latitude (Gps)"
                            dbdataset.Columns("Länge (GPS)").ColumnName = "Longitude (Gps) "
                            dbdataset.Columns("Gangzahl Soll").ColumnName = "Paramétrer le filetage"
                            dbdataset.Columns("Gangzahl Ist").ColumnName = "Filetage actuel "
                            dbdataset.Columns("Durchschnittsdrehmoment").ColumnName = "Couple moyen"
                            dbdataset.Columns("Losbrechmoment").ColumnName = "Couple de décollement"
                            dbdataset.Columns("Schieber").ColumnName = "Filetage"
                    End Select
                ' Family 4, the H tools: the 11 columns from satzhem, the smallest set apart from
                ' set 0.
                Case 4
                    Select Case My.Settings.Sprache
                        ' Identity renames again; they only check that Typ, Seriennummer and Hübe
                        ' came back from the query.
                        Case 0
                            dbdataset.Columns("Lfd.Nr.").ColumnName = "Lfd.Nr."
                            dbdataset.Columns("Vorgangsnr.").ColumnName = "Vorgangsnr."
                            dbdataset.Columns("Datum").ColumnName = "Datum"
                            dbdataset.Columns("Uhrzeit").ColumnName = "Uhrzeit"
                            dbdataset.Columns("Ergebnis").ColumnName = "Ergebnis"
                            dbdataset.Columns("Drehmoment Soll").ColumnName = "Drehmoment Soll"
                            dbdataset.Columns("Drehmoment Ist").ColumnName = "Drehmoment Ist"
                            dbdataset.Columns("Einheit").ColumnName = "Einheit"
                            dbdataset.Columns("Typ").ColumnName = "Typ"
                            dbdataset.Columns("Seriennummer").ColumnName = "Seriennummer"
                            dbdataset.Columns("Hübe").ColumnName = "Hübe"

                        ' Vorgangsnr. gets the same English heading, "Bolt-ID.", as in sets 1 to
                        ' 3.
                        Case 1
                            dbdataset.Columns("Lfd.Nr.").ColumnName = "ID."
                            dbdataset.Columns("Vorgangsnr.").ColumnName = "Bolt-ID."
                            dbdataset.Columns("Datum").ColumnName = "Date"
                            dbdataset.Columns("Uhrzeit").ColumnName = "Time"
                            dbdataset.Columns("Ergebnis").ColumnName = "Result"
                            dbdataset.Columns("Drehmoment Soll").ColumnName = "Set Torque"
                            dbdataset.Columns("Drehmoment Ist").ColumnName = "Actual Torque"
                            dbdataset.Columns("Einheit").ColumnName = "Unit"
                            dbdataset.Columns("Typ").ColumnName = "Type"
                            dbdataset.Columns("Seriennummer").ColumnName = "Serial"
                            dbdataset.Columns("Hübe").ColumnName = "Strokes"

                        ' Typ keeps the heading "Type" in both English and French, which is
                        ' allowed because only one language is applied to the table.
                        Case 2
                            dbdataset.Columns("Lfd.Nr.").ColumnName = "Id."
                            dbdataset.Columns("Vorgangsnr.").ColumnName = "Id.Vis"
                            dbdataset.Columns("Datum").ColumnName = "Date"
                            dbdataset.Columns("Uhrzeit").ColumnName = "Heure"
                            dbdataset.Columns("Ergebnis").ColumnName = "Résultat"
                            dbdataset.Columns("Drehmoment Soll").ColumnName = "Paramétrer le couple cible"
                            dbdataset.Columns("Drehmoment Ist").ColumnName = "Couple actuel"
                            dbdataset.Columns("Einheit").ColumnName = "Unité"
                            dbdataset.Columns("Typ").ColumnName = "Type"
                            dbdataset.Columns("Seriennummer").ColumnName = "Série"
                            dbdataset.Columns("Hübe").ColumnName = "Touches"
                    End Select
            End Select


            ' Reached only after every rename for the current columnSet has succeeded, so the grid
            ' builds its columns from the final headings.
            TransparentDataGridView1.DataSource = dbdataset

        Catch ex As Exception

        End Try
        ' Reached after the grid step whether or not it failed, since the Try above catches every
        ' exception there. By this point each reader has already been closed, so only the
        ' connection remains open.
        db2.Close()
    End Sub

End Class
