' Two handlers on the datalogger form talk to a measuring tool over the shared serial port
' mySerialPort; closing a log also updates the local SQLite database medlog.sqlite. Both refuse to
' run while BackgroundWorker1 is busy, then set the port to 115200 baud 8N1. Tools whose name in
' ComboBox1 starts with A, B, H, V, M or S get a greeting wait for "Ok" and a line-by-line command
' exchange. Other tools get one compact command and accept any non-empty reply. Neither handler
' closes the port, so a later call finds it open and skips the connect and greeting step. Texts
' come from My.Settings.Sprache values 0, 1 and 2.
Imports System.Math
Imports System.IO
Imports System.ComponentModel

Imports System.Threading
Imports System.Net.Mail
Imports System.Data.SQLite


Partial Public Class MED_Datalogger
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets the tool's real-time clock from the PC clock, using either the multi-step field
    ''' protocol or a single epoch-seconds command, depending on the first letter of the tool name.
    ''' </summary>
    Private Sub UhrstellenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UhrstellenToolStripMenuItem.Click
        ' Runs only while BackgroundWorker1 is idle; otherwise the closing ElseIf chain only shows
        ' a message.
        If BackgroundWorker1.IsBusy <> True Then
            ' The six fields are read here, before the prompt is dismissed, so the field protocol
            ' sends the time of the click. Each is an unpadded number, so 9:05 yields hour "9" and
            ' minute "5".
            Dim RTCtag As String = Date.Now.Day()
            Dim RTCmon As String = Date.Now.Month
            Dim RTCyr As String = Date.Now.Year
            Dim RTCstd As String = Date.Now.Hour()
            Dim RTCmin As String = Date.Now.Minute
            Dim RTCsek As String = Date.Now.Second

            ' Only Sprache 0, 1 and 2 produce a prompt and a status text; for any other value the
            ' label keeps whatever text it had.
            If My.Settings.Sprache = 0 Then
                MsgBox("Datentransfer am Gerät aktivieren!", MsgBoxStyle.OkOnly)
                Label1.Text = "Uhr wird gestellt..."
            ElseIf My.Settings.Sprache = 1 Then
                MsgBox("Please activate datatransfer at the tool.", MsgBoxStyle.OkOnly)
                Label1.Text = "Set RTC..."
            ElseIf My.Settings.Sprache = 2 Then
                MsgBox("Svp activer le transfert de données sur l'outil.", MsgBoxStyle.OkOnly)
                Label1.Text = "Paramétrer RTC…"
            End If

            Label1.Visible = True
            Label1.Update()
            ' Update forces the label to repaint at once, because the handler blocks the UI thread
            ' until the whole serial exchange has finished.
            Thread.Sleep(200)

            ' ReadTimeout of 10000 ms makes each ReadLine below throw after 10 s without a line,
            ' which ends any wait loop through the Catch.
            mySerialPort.BaudRate = 115200
            mySerialPort.Parity = System.IO.Ports.Parity.None
            mySerialPort.StopBits = System.IO.Ports.StopBits.One
            mySerialPort.DataBits = 8
            mySerialPort.Handshake = System.IO.Ports.Handshake.None
            mySerialPort.ReadTimeout = 10000
            Dim reply As String = Nothing

            Try
                ' The greeting wait happens only when the port is opened here; a port still open
                ' from an earlier command goes straight to the command.
                If mySerialPort.IsOpen <> True Then
                    mySerialPort.Open()

                    ' ComboBox1.Text(0) is the first character of the tool name; an empty name
                    ' makes this index throw, which lands in the Catch and shows the no-connection
                    ' message.
                    If ComboBox1.Text(0) = "A" Or ComboBox1.Text(0) = "B" Or ComboBox1.Text(0) = "H" Or ComboBox1.Text(0) = "V" Or ComboBox1.Text(0) = "M" Or ComboBox1.Text(0) = "S" Or ComboBox1.Text(0) = "" Then
                        ' Lines other than "Ok" are read and discarded until the greeting arrives.
                        While (reply <> "Ok")
                            reply = mySerialPort.ReadLine()
                        End While
                    End If
                End If

                Thread.Sleep(1000)
                If ComboBox1.Text(0) = "A" Or ComboBox1.Text(0) = "B" Or ComboBox1.Text(0) = "H" Or ComboBox1.Text(0) = "V" Or ComboBox1.Text(0) = "M" Or ComboBox1.Text(0) = "S" Or ComboBox1.Text(0) = "" Then
                    ' Reset so the "Ok" of the connect wait does not count as the reply to Set Time.
                    reply = ""
                    ' The field protocol needs two acknowledgements: one for "Set Time" and one
                    ' for the time line that follows.
                    mySerialPort.WriteLine("Set Time")

                    While (reply <> "Ok")
                        reply = mySerialPort.ReadLine()
                    End While

                    ' Reset is required. reply still holds "Ok" from the previous loop, and
                    ' without the reset the next wait would be skipped.
                    reply = ""
                    ' Sends "day,month,year,hour,minute,second;" with the unpadded values from
                    ' above, so a time of 14:07:09 ends the line with ",14,7,9;".
                    mySerialPort.WriteLine(RTCtag + "," + RTCmon + "," + RTCyr + "," + RTCstd + "," + RTCmin + "," + RTCsek + ";")

                    ' Only after this second "Ok" does the label report that the clock is set.
                    While (reply <> "Ok")
                        reply = mySerialPort.ReadLine()

                    End While
                Else

                    ' Seconds since 1970-01-01 UTC. TotalSeconds is a Double, so the value sent
                    ' carries a fractional part, always with a decimal point, since the comma
                    ' separates the fields.
                    Dim now As Double = (DateTime.UtcNow - New DateTime(1970, 1, 1, 0, 0, 0)).TotalSeconds
                    ' With serial-number sending checked, the tool name is put in front, giving
                    ' "<name>RTC,<seconds>"; otherwise the line is just "RTC,<seconds>".
                    If SeriennummerSendenToolStripMenuItem.Checked = True Then
                        mySerialPort.WriteLine(ComboBox1.Text + "RTC" + "," & now.ToString(Globalization.CultureInfo.InvariantCulture))

                    Else
                        mySerialPort.WriteLine("RTC" + "," & now.ToString(Globalization.CultureInfo.InvariantCulture))

                    End If
                    ' Any non-empty line counts as the acknowledgement; its content is only echoed
                    ' to the console, not checked.
                    reply = ""
                    While (reply = "")
                        reply = mySerialPort.ReadLine()
                    End While
                    Console.WriteLine(reply)

                End If

                If My.Settings.Sprache = 0 Then

                    Label1.Text = "Uhr gestellt."
                ElseIf My.Settings.Sprache = 1 Then

                    Label1.Text = "RTC Set"
                ElseIf My.Settings.Sprache = 2 Then
                    Label1.Text = "RTC paramétré"

                End If

                Label1.Visible = True
                Label1.Update()
            Catch ex As Exception
                ' Err.Description carries the message of the caught exception, such as a ReadLine
                ' timeout or a failure to open the port; the label is hidden rather than left
                ' showing progress text.
                If My.Settings.Sprache = 0 Then
                    MsgBox("Keine Verbindung möglich " + Err.Description, MsgBoxStyle.OkOnly)
                ElseIf My.Settings.Sprache = 1 Then
                    MsgBox("No connection. " + Err.Description, MsgBoxStyle.OkOnly)
                ElseIf My.Settings.Sprache = 2 Then
                    MsgBox("Pas de connexion . " + Err.Description, MsgBoxStyle.OkOnly)
                End If
                Label1.Visible = False
            End Try

        ElseIf My.Settings.Sprache = 0 Then
            MsgBox("Funktion nicht möglich. Datentransfer aktiv. Mit Abbrechen Datentransfer beenden.", MsgBoxStyle.OkOnly)
        ElseIf My.Settings.Sprache = 1 Then
            MsgBox("Please cancel datatransfer before set RTC.", MsgBoxStyle.OkOnly)
        ElseIf My.Settings.Sprache = 2 Then
            MsgBox("Svp annuler le transfert de données avant de paramétrer le RTC.", MsgBoxStyle.OkOnly)
        End If

    End Sub
    ''' <summary>
    ''' Closes the selected log. It tells the tool to delete or close it, then marks it closed in
    ''' medlog.sqlite by renaming it with a date and "_G" suffix and setting Geschlossen to "G".
    ''' When the field all is 1, the confirmation and the activation prompt are skipped.
    ''' </summary>
    Private Sub Button2_Click_1(sender As Object, e As EventArgs) Handles Button2.Click
        ' Msg keeps its default, which is not Ok, when all is 1 or Sprache is outside 0 to 2. In
        ' that case only all = 1 lets the action proceed.
        Dim Msg As MsgBoxResult
        If BackgroundWorker1.IsBusy <> True Then
            If all = 0 Then

                If My.Settings.Sprache = 0 Then
                    Msg = MsgBox("Logdatei wird NUR vom Gerät gelöscht.", MsgBoxStyle.OkCancel)
                ElseIf My.Settings.Sprache = 1 Then
                    Msg = MsgBox("File will only be deleted from tool.", MsgBoxStyle.OkCancel)
                ElseIf My.Settings.Sprache = 2 Then
                    Msg = MsgBox("Le fichier seul sera supprimé de l'outil.", MsgBoxStyle.OkCancel)
                End If

            End If

            If Msg = MsgBoxResult.Ok Or all = 1 Then

                Dim selectedTool As String
                Dim selectedLog As String


                ' Connects only when the port is closed; a port left open by an earlier command
                ' skips the greeting wait and the "Serial" request.
                If mySerialPort.IsOpen <> True Then

                    If all = 0 Then
                        If My.Settings.Sprache = 0 Then
                            MsgBox("Datentransfer am Gerät aktivieren!", MsgBoxStyle.OkOnly)
                            Label1.Text = "Verbinde..."
                        ElseIf My.Settings.Sprache = 1 Then
                            MsgBox("Please activate datatransfer at the tool.", MsgBoxStyle.OkOnly)
                            Label1.Text = "Connection..."
                        ElseIf My.Settings.Sprache = 2 Then
                            MsgBox("Svp activer le transfert de données sur l'outil.", MsgBoxStyle.OkOnly)
                            Label1.Text = "Connexion..."
                        End If
                        Label1.Visible = True
                        Label1.Update()
                    End If


                    Thread.Sleep(200)
                    mySerialPort.BaudRate = 115200
                    mySerialPort.Parity = System.IO.Ports.Parity.None
                    mySerialPort.StopBits = System.IO.Ports.StopBits.One
                    mySerialPort.DataBits = 8
                    mySerialPort.Handshake = System.IO.Ports.Handshake.None
                    mySerialPort.ReadTimeout = 10000
                    Dim reply As String = Nothing

                    ' A failure here is reported but does not return from the method: the database
                    ' and device steps below still run against whatever state the port is in.
                    Try

                        mySerialPort.Open()
                        If ComboBox1.Text(0) = "A" Or ComboBox1.Text(0) = "B" Or ComboBox1.Text(0) = "H" Or ComboBox1.Text(0) = "V" Or ComboBox1.Text(0) = "M" Or ComboBox1.Text(0) = "S" Or ComboBox1.Text(0) = "" Then
                            While (reply <> "Ok")
                                reply = mySerialPort.ReadLine()
                            End While
                        End If

                        If My.Settings.Sprache = 0 Then
                            Label1.Text = "Verbunden"
                        ElseIf My.Settings.Sprache = 1 Then
                            Label1.Text = "Connected"
                        ElseIf My.Settings.Sprache = 2 Then
                            Label1.Text = "Connecté"
                        End If
                        Label1.Visible = True

                        If ComboBox1.Text(0) = "A" Or ComboBox1.Text(0) = "B" Or ComboBox1.Text(0) = "H" Or ComboBox1.Text(0) = "V" Or ComboBox1.Text(0) = "M" Or ComboBox1.Text(0) = "S" Or ComboBox1.Text(0) = "" Then

                            ' The line answering "Serial" is read into the local reply and not
                            ' used further.
                            mySerialPort.WriteLine("Serial")
                            reply = mySerialPort.ReadLine()
                        End If


                    Catch ex As Exception
                        If My.Settings.Sprache = 0 Then
                            MsgBox("Keine Verbindung möglich " + Err.Description, MsgBoxStyle.OkOnly)
                        ElseIf My.Settings.Sprache = 1 Then
                            MsgBox("No connection " + Err.Description, MsgBoxStyle.OkOnly)
                        ElseIf My.Settings.Sprache = 2 Then
                            MsgBox("Pas de connexion " + Err.Description, MsgBoxStyle.OkOnly)
                        End If

                        Label1.Visible = False
                    End Try
                End If


                ' Both names are captured here and used for every database lookup; the delete
                ' below sends ComboBox2.Text, which still holds the same value.
                selectedTool = ComboBox1.Text
                selectedLog = ComboBox2.Text

                Try
                    If My.Settings.Sprache = 0 Then
                        Label1.Text = "Lösche"
                    ElseIf My.Settings.Sprache = 1 Then
                        Label1.Text = "Delete"
                    ElseIf My.Settings.Sprache = 2 Then
                        Label1.Text = "Supprimer"
                    End If
                    Label1.Visible = True
                    Label1.Update()

                    'Database
                    Dim dbConnection As New SQLiteConnection("Data Source=medlog.sqlite;Version=3")
                    ' The relative data source is resolved against the process's current
                    ' directory.
                    dbConnection.Open()

                    'ID des Tool ermitteln
                    Dim query As String = "SELECT * FROM tools WHERE Tool= @Tool"
                    ' If several tool rows match, the loop keeps the ID of the last one; if none
                    ' match, TID stays Nothing.
                    Dim command As New SQLiteCommand(query, dbConnection)
                    command.Parameters.AddWithValue("@Tool", selectedTool)
                    Dim reader As SQLiteDataReader = command.ExecuteReader()
                    Dim TID As String = Nothing
                    While reader.Read()
                        TID = reader("ID")

                    End While

                    ' Pairing the name with the tool ID keeps same-named logs of other tools out;
                    ' again the last matching row wins.
                    query = "SELECT * FROM logs WHERE Name = @Name AND TID = @TID"
                    command = New SQLiteCommand(query, dbConnection)
                    command.Parameters.AddWithValue("@Name", selectedLog)
                    command.Parameters.AddWithValue("@TID", TID)
                    reader = command.ExecuteReader()
                    Dim ID As String = Nothing

                    'ID des Logs ermitteln
                    While reader.Read()
                        Try
                            ID = reader("ID")
                        Catch ex As Exception
                            ' dann wurde die ID wohl nicht gefunden? oder ??
                        End Try

                    End While


                    ' Reads the closed flag, so a log already marked "G" is neither sent to the
                    ' tool again nor renamed a second time.
                    query = "SELECT * FROM logs WHERE ID = @ID"
                    Dim command1 As New SQLiteCommand(query, dbConnection)
                    command1.Parameters.AddWithValue("@ID", ID)
                    Dim reader1 As SQLiteDataReader = command1.ExecuteReader()
                    Dim Geschlossen As String = Nothing

                    'geschlossen?
                    While reader1.Read()
                        Try
                            Geschlossen = reader1("Geschlossen")
                        Catch ex As Exception
                            ' dann wurde die ID wohl nicht gefunden? oder ??
                        End Try
                    End While

                    ' VB compares Nothing as an empty string, so when no log row was found
                    ' Geschlossen is Nothing and this branch still sends the delete to the tool.
                    If Geschlossen <> "G" Then
                        'Nur wenn es noch nicht "G"eschlossen ist
                        If ComboBox1.Text(0) = "A" Or ComboBox1.Text(0) = "B" Or ComboBox1.Text(0) = "H" Or ComboBox1.Text(0) = "V" Or ComboBox1.Text(0) = "M" Or ComboBox1.Text(0) = "S" Or ComboBox1.Text(0) = "" Then

                            ' Protocol for the named tool families: "loadLog", a 100 ms pause,
                            ' "Delete", wait for "Ok", then the log name, and wait for a second
                            ' "Ok".
                            mySerialPort.WriteLine("loadLog")
                            Thread.Sleep(100)

                            mySerialPort.WriteLine("Delete")
                            ' reply starts as a value other than "Ok" so the loop reads at least
                            ' one line.
                            Dim reply As String = " "
                            While (reply <> "Ok")
                                reply = mySerialPort.ReadLine()
                            End While

                            mySerialPort.WriteLine(ComboBox2.Text)
                            reply = ""
                            While (reply <> "Ok")
                                reply = mySerialPort.ReadLine()

                            End While

                        Else

                            ' Other tools get the single command "DJD", prefixed with the tool
                            ' name when serial-number sending is checked; any non-empty line ends
                            ' the wait.
                            If SeriennummerSendenToolStripMenuItem.Checked = True Then
                                mySerialPort.WriteLine(ComboBox1.Text + "DJD")

                            Else
                                mySerialPort.WriteLine("DJD")

                            End If
                            Dim reply As String = ""
                            While (reply = "")
                                reply = mySerialPort.ReadLine()
                            End While

                        End If
                    End If ' ----GESCHLOSSEN---

                    ' Repeats the three lookups with the same captured names after the device
                    ' step, so the rename below is skipped if the flag now reads "G".
                    query = "SELECT * FROM tools WHERE Tool= @Tool"
                    command = New SQLiteCommand(query, dbConnection)
                    command.Parameters.AddWithValue("@Tool", selectedTool)
                    reader = command.ExecuteReader()


                    While reader.Read()
                        TID = reader("ID")
                    End While

                    query = "SELECT * FROM logs WHERE Name = @Name AND TID = @TID"
                    command = New SQLiteCommand(query, dbConnection)
                    command.Parameters.AddWithValue("@Name", selectedLog)
                    command.Parameters.AddWithValue("@TID", TID)
                    reader = command.ExecuteReader()


                    While reader.Read()
                        Try
                            ID = reader("ID")
                        Catch ex As Exception
                            ' dann wurde die ID wohl nicht gefunden? oder ??
                        End Try

                    End While

                    query = "SELECT * FROM logs WHERE ID = @ID"
                    command = New SQLiteCommand(query, dbConnection)
                    command.Parameters.AddWithValue("@ID", ID)
                    reader = command.ExecuteReader()

                    Geschlossen = Nothing
                    While reader.Read()
                        Try
                            Geschlossen = reader("Geschlossen")
                        Catch ex As Exception
                            ' dann wurde die ID wohl nicht gefunden? oder ??

                        End Try

                    End While


                    If Geschlossen <> "G" Then
                        'Von selbst geschlossen
                        'Log umbenennen
                        query = ("UPDATE logs SET Name = Name || '_' || @Datum || '_G' WHERE ID=@ID")
                        ' The rename appends "_", the current date and time as CStr formats them
                        ' under the PC's culture, and "_G". A log "Run1" becomes "Run1_<date
                        ' time>_G".
                        command = New SQLiteCommand(query, dbConnection)
                        command.Parameters.AddWithValue("@Datum", CStr(Date.Now))
                        command.Parameters.AddWithValue("@ID", ID)
                        command.ExecuteNonQuery()

                        query = ("UPDATE logs SET Geschlossen = '" + "G" + "'" + "WHERE ID= @ID")
                        ' Geschlossen is set to "G" in a separate statement, keyed by the same ID
                        ' as the rename.
                        command = New SQLiteCommand(query, dbConnection)
                        command.Parameters.AddWithValue("@ID", ID)
                        command.ExecuteNonQuery()


                        'Logs anzeigen
                        query = "SELECT * FROM Logs WHERE TID= @TID"
                        ' Reloads the tool's log list so ComboBox2 shows the renamed entry in
                        ' place of the old name.
                        command = New SQLiteCommand(query, dbConnection)
                        command.Parameters.AddWithValue("@TID", TID)
                        reader = command.ExecuteReader()

                        ComboBox2.Text = ""
                        ComboBox2.Items.Clear()
                        While reader.Read()
                            ComboBox2.Items.Add(reader("Name"))
                        End While
                    End If


                    ' After the connection closes, "Exit" is still sent and the deleted label
                    ' still shown, even when the log was already closed and no device command went
                    ' out.
                    dbConnection.Close()

                    mySerialPort.WriteLine("Exit")

                    If My.Settings.Sprache = 0 Then
                        Label1.Text = "Gelöscht"
                    ElseIf My.Settings.Sprache = 1 Then
                        Label1.Text = "Deleted"
                    ElseIf My.Settings.Sprache = 2 Then
                        Label1.Text = "Supprimé"
                    End If
                    Label1.Visible = True
                    Label1.Update()
                Catch ex As Exception
                    ' Database errors land here too and are shown with the same no-connection
                    ' text.
                    If My.Settings.Sprache = 0 Then
                        MsgBox("Keine Verbindung möglich " + Err.Description, MsgBoxStyle.OkOnly)
                    ElseIf My.Settings.Sprache = 1 Then
                        MsgBox("No connection " + Err.Description, MsgBoxStyle.OkOnly)
                    ElseIf My.Settings.Sprache = 2 Then
                        MsgBox("Pas de connexion " + Err.Description, MsgBoxStyle.OkOnly)
                    End If
                    Label1.Visible = False
                End Try
            End If
        ElseIf My.Settings.Sprache = 0 Then
            ' Reached only while BackgroundWorker1 is busy; nothing is sent and the database is
            ' not touched.
            MsgBox("Funktion nicht möglich. Datentransfer aktiv. Mit Abbrechen Datentransfer beenden.", MsgBoxStyle.OkOnly)
        ElseIf My.Settings.Sprache = 1 Then
            MsgBox("Please cancel datatransfer before close file.", MsgBoxStyle.OkOnly)
        ElseIf My.Settings.Sprache = 2 Then
            MsgBox("Svp annuler le transfert des données avant de fermer le fichier.", MsgBoxStyle.OkOnly)
        End If

    End Sub


End Class
