' Downloads measurement records from a tool over the serial port, on the BackgroundWorker1 thread,
' and stores them in the local SQLite database medlog.sqlite. DoWork opens the port, identifies
' the tool by its serial number and registers it in the tools table. For each log on the tool it
' then finds or creates a logs row, resumes after the highest stored Lfd.Nr. and requests records
' one by one until the tool's record count is reached or stopclick is set. Families A, B, H, V, M,
' S and an empty family use a command handshake in which the tool confirms steps with "Ok"; any
' other family uses GNJ/GJD requests against a single STANDARD.LOG. Controls are changed only
' through Me.Invoke, and every query gets its positional @p parameters from
' CreateParameterCommand.
Imports System.IO.Ports
Imports System.Threading
Imports System.ComponentModel
Imports System.Data.SQLite

Partial Public Class MED_Datalogger
    Inherits Form

    ''' <summary>
    ''' Resets stopclick, which both download loops test before each pass, so a true value ends the
    ''' run after the current record while the final Exit, label and refresh steps still run.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        stopclick = False
        Dim SelectedBox As String = ""
        Dim SelectedLog As String = ""
        Dim reply As String
        ' Sprache selects the UI language: 0 German, 1 English, 2 French. Any other value shows no
        ' prompt and no label text.
        Select Case My.Settings.Sprache
            Case 0

                ' MsgBox blocks this worker thread until the user confirms, so the port is opened
                ' only after the user has been asked to enable transfer on the tool.
                MsgBox("Datentransfer am Gerät aktivieren!")
                changeLabelText(Label1, "Verbinde...")
                Me.Invoke(Sub() Label1.Text = "Verbinde...")
                Me.Invoke(Sub() Label1.Visible = True)
                Me.Invoke(Sub() Label1.Update())
            Case 1
                MsgBox("Activate datatransfer at tool.")
                changeLabelText(Label1, "Connection...")
                Me.Invoke(Sub() Label1.Text = "Connection...")
                Me.Invoke(Sub() Label1.Visible = True)
                Me.Invoke(Sub() Label1.Update())
            Case 2
                MsgBox("Svp activer le transfert de données sur l'outil.")
                changeLabelText(Label1, "Connexion...")
                Me.Invoke(Sub() Label1.Text = "Connexion...")
                Me.Invoke(Sub() Label1.Visible = True)
                Me.Invoke(Sub() Label1.Update())
        End Select
        System.Threading.Thread.Sleep(200)

        ' Fixed line settings of 115200 baud, 8 data bits, no parity, one stop bit and no
        ' handshake. With the 10 s ReadTimeout, a missing line makes ReadLine throw
        ' TimeoutException, and BackgroundWorker hands that exception to its completion event.
        mySerialPort.BaudRate = 115200
        mySerialPort.Parity = Parity.None
        mySerialPort.StopBits = StopBits.One
        mySerialPort.DataBits = 8
        mySerialPort.Handshake = Handshake.None
        mySerialPort.ReadTimeout = 10000

        reply = Nothing
        ' Closing an open port first means the Open below always runs, with the settings just
        ' assigned.
        If mySerialPort.IsOpen = True Then mySerialPort.Close()
        If Not (mySerialPort.IsOpen = True) Then
            mySerialPort.Open()
            If toolFamily = "A" Or toolFamily = "B" Or toolFamily = "H" Or toolFamily = "V" Or toolFamily = "M" Or toolFamily = "S" Or toolFamily = "" Then
                ' Lines other than exactly "Ok" are read and discarded. The wait ends only on that
                ' line or on a read timeout.
                Do Until reply = "Ok"
                    reply = mySerialPort.ReadLine()
                Loop
            End If

        End If
        Select Case My.Settings.Sprache
            Case 0
                Me.Invoke(Sub() Label1.Text = "Verbunden")
                Me.Invoke(Sub() Label1.Visible = True)
                Me.Invoke(Sub() Label1.Update())
            Case 1
                Me.Invoke(Sub() Label1.Text = "Connected")
                Me.Invoke(Sub() Label1.Visible = True)
                Me.Invoke(Sub() Label1.Update())
            Case 2
                Me.Invoke(Sub() Label1.Text = "Connecté")
                Me.Invoke(Sub() Label1.Visible = True)
                Me.Invoke(Sub() Label1.Update())
        End Select
        reply = ""
        If toolFamily = "A" Or toolFamily = "B" Or toolFamily = "H" Or toolFamily = "V" Or toolFamily = "M" Or toolFamily = "S" Or toolFamily = "" Then
            ' Sends "Serial" until a reply of exactly 7 characters arrives. Each reply overwrites
            ' SelectedBox, serialNumber and toolFamily, so the last reply wins. For example,
            ' "M123456" leaves toolFamily "M".
            Do Until reply.Length = 7
                mySerialPort.WriteLine("Serial")
                reply = ""
                reply = mySerialPort.ReadLine()
                SelectedBox = reply
                ' The first character of the serial number sets toolFamily. toolFamily decides the
                ' protocol and, through SelectedBox, the record table. An empty reply leaves
                ' toolFamily empty.
                toolFamily = Strings.Left(SelectedBox, 1)
                serialNumber = SelectedBox
            Loop
        Else
            ' When toolFamily is not one of these letters, the serial number kept in serialNumber
            ' from an earlier run is used instead of querying the tool.
            reply = serialNumber
            SelectedBox = serialNumber
        End If



        Dim conn As SQLiteConnection
        ' The relative path resolves against the process working directory. The connection stays
        ' open for the whole download and is closed on both exit paths.
        conn = New SQLiteConnection("Data Source=medlog.sqlite;Version=3")

        conn.Open()
        Dim query As String = "SELECT * FROM tools WHERE tool=@p0"
        ' At this point reply holds the serial number, which serves as the tools key.
        Using toolReader = CreateParameterCommand(query, conn, reply).ExecuteReader()


            If toolReader.HasRows Then
                Select Case My.Settings.Sprache
                    Case 0
                        Me.Invoke(Sub() updateToolBox())
                    Case 1
                        Me.Invoke(Sub() updateToolBox_En())
                    Case 2
                        Me.Invoke(Sub() updateToolBox_Fr())
                End Select

                Me.Invoke(Sub() Label1.Visible = True)
                Me.Invoke(Sub() Label1.Update())
            Else
                ' An unknown tool is inserted with its serial number as both Tool and Bezeichnung.
                ' ComboBox1 is then refilled from every tool in ID order.
                Dim query0 As String = "INSERT INTO tools (Tool, Bezeichnung) VALUES (@p0, @p1)"
                Dim cmd0 = CreateParameterCommand(query0, conn, reply, reply)
                cmd0.ExecuteNonQuery()

                query = "SELECT * FROM tools order by ID"
                Dim cmd2 As SQLiteCommand
                cmd2 = New SQLiteCommand(query, conn)
                Dim Reader As SQLiteDataReader
                Reader = cmd2.ExecuteReader

                Me.Invoke(Sub() ComboBox1.Items.Clear())

                While Reader.Read()
                    ' Invoke is synchronous, so the lambda reads Reader(1), the second column,
                    ' while the reader is still on the current row.
                    Me.Invoke(Sub() ComboBox1.Items.Add(Reader(1)))
                End While

                Select Case My.Settings.Sprache
                    Case 0
                        Me.Invoke(Sub() updateToolBox())
                    Case 1
                        Me.Invoke(Sub() updateToolBox_En())
                    Case 2
                        Me.Invoke(Sub() updateToolBox_Fr())
                End Select
                Me.Invoke(Sub() Label1.Visible = True)
                Me.Invoke(Sub() Label1.Update())
            End If
        End Using
        query = "SELECT * FROM tools WHERE Tool= @p0"
        Dim reader1 As SQLiteDataReader
        reader1 = CreateParameterCommand(query, conn, reply).ExecuteReader
        Dim toolid = ""
        ' If several tools rows match, the last one's ID is used. If none matches, toolid stays
        ' "".
        While reader1.Read()
            toolid = reader1("ID")
        End While

        reply = ""
        Dim i As Integer = 1

        Dim SelectedLogIndex As Integer = 0

        ' LogFiles has slots 0 to 200. A name list with more than 201 comma-separated entries
        ' raises IndexOutOfRangeException at the assignment below.
        Dim LogFiles(200) As String
        Dim LFD = " "
        If toolFamily = "A" Or toolFamily = "B" Or toolFamily = "H" Or toolFamily = "V" Or toolFamily = "M" Or toolFamily = "S" Or toolFamily = "" Then

            Dim tries As Integer = 0
            ' Repeats "Log" until a non-empty line arrives. The 2 s ReadTimeout set here also
            ' stays in force for every later read.
            Do Until reply <> ""
                mySerialPort.WriteLine("Log")
                mySerialPort.ReadTimeout = 2000
                reply = mySerialPort.ReadLine()


                Thread.Sleep(1)
                tries = tries + 1
                ' After two empty replies the session is ended. The tool gets "Exit", the
                ' connection and port are closed, the controls are hidden and DoWork returns
                ' without downloading.
                If tries = 2 And reply = "" Then
                    mySerialPort.WriteLine("Exit")
                    Select Case My.Settings.Sprache
                        Case 0
                            Me.Invoke(Sub() Label1.Text = "Fertig")
                        Case 1
                            Me.Invoke(Sub() Label1.Text = "Done")
                        Case 2
                            Me.Invoke(Sub() Label1.Text = "Fait")
                    End Select
                    Me.Invoke(Sub() Label1.Visible = True)
                    Me.Invoke(Sub() Label1.Update())
                    conn.Close()
                    Me.Invoke(Sub() Label1.Visible = True)
                    Me.Invoke(Sub() Label1.Update())
                    conn.Close()
                    Me.Invoke(Sub() Button4.Visible = False)
                    Me.Invoke(Sub() Label4.Visible = False)
                    Me.Invoke(Sub() Label1.Visible = False)
                    Me.Invoke(Sub() Label4.Visible = False)
                    Me.Invoke(Sub() Button4.Visible = False)
                    mySerialPort.Close()
                    BackgroundWorker1.CancelAsync()
                    Exit Sub
                End If
            Loop
            Console.WriteLine(reply)
            ' i becomes the number of split pieces. The log loop below handles indexes 0 to i-2,
            ' so the last piece is skipped. For example, "A.LOG,B.LOG," gives 3 pieces and
            ' downloads A.LOG and B.LOG.
            i = 0
            Dim charSeparators() As Char = {","c}
            Dim strings() = reply.Split(charSeparators)
            Dim s As String
            For Each s In strings
                LogFiles(i) = s
                i = i + 1
            Next
            ' Sent without waiting for any reply.
            mySerialPort.WriteLine("loadLog")
            SelectedLogIndex = 0
            LFD = " "

        Else
            LogFiles(0) = "STANDARD.LOG"
            ' i = 2 makes the log loop run exactly once, for index 0.
            i = 2
            SelectedLogIndex = 0
            LFD = " "
        End If


        ' Each pass handles one log: it reads the record count, finds or creates the logs row,
        ' fixes the start number and then runs the record loop.
        While SelectedLogIndex < i - 1 And stopclick = False
            Dim recordCount As String = ""
            If toolFamily = "A" Or toolFamily = "B" Or toolFamily = "H" Or toolFamily = "V" Or toolFamily = "M" Or toolFamily = "S" Or toolFamily = "" Then

                ' "giveID" is followed by the log name. The next line from the tool is taken as
                ' that log's record count, and vorhandeneSatze bounds the record loop.
                mySerialPort.WriteLine("giveID")
                Thread.Sleep(20)
                mySerialPort.WriteLine(LogFiles(SelectedLogIndex))
                SelectedLog = LogFiles(SelectedLogIndex)
                recordCount = mySerialPort.ReadLine()
                vorhandeneSatze = recordCount
            Else
                If SeriennummerSendenToolStripMenuItem.Checked Then
                    ' When the menu item is checked, the serial number prefixes the command. Every
                    ' occurrence of it is then removed from the reply, so with serial "X12" the
                    ' reply "X12250" becomes "250".
                    mySerialPort.WriteLine(serialNumber + "GNJ")
                Else
                    mySerialPort.WriteLine("GNJ")

                End If
                reply = ""
                Do Until reply <> ""
                    reply = mySerialPort.ReadLine()
                Loop
                reply = reply.Replace(serialNumber, "")
                recordCount = reply
                vorhandeneSatze = recordCount
                SelectedLog = "STANDARD.LOG"
                Console.WriteLine(recordCount)
            End If

            query = "SELECT * FROM logs WHERE Name = @p0 AND TID = @p1"

            ' reader2 only tests whether this tool already has a log of this name. The ID and the
            ' last record number are read separately below.
            Using reader2 = CreateParameterCommand(query, conn, LogFiles(SelectedLogIndex), toolid).ExecuteReader()

                If reader2.HasRows Then

                    query = "SELECT * FROM logs WHERE Name = @p0 AND TID = @p1"
                    Dim reader4 As SQLiteDataReader
                    reader4 = CreateParameterCommand(query, conn, LogFiles(SelectedLogIndex), toolid).ExecuteReader
                    Dim iID As String
                    iID = Nothing
                    ' With several matching logs rows, the last ID read is used.
                    While reader4.Read()
                        iID = reader4("ID")
                    End While
                    reader4.Close()

                    ' The first character of SelectedBox picks the record table: M or V satz, A or
                    ' B satzmad, S satzmsd, H satzhem. Any family outside the handshake set uses
                    ' satzstahlwille. An empty SelectedBox makes this index throw.
                    If SelectedBox(0) = "M" Or SelectedBox(0) = "V" Then
                        query = "SELECT * FROM satz WHERE LID = @p0 ORDER BY [Lfd.Nr.] DESC LIMIT 1"
                    End If

                    If SelectedBox(0) = "A" Or SelectedBox(0) = "B" Then

                        query = "SELECT * FROM satzmad WHERE LID = @p0 ORDER BY [Lfd.Nr.] DESC LIMIT 1"
                    End If
                    If SelectedBox(0) = "S" Then

                        query = "SELECT * FROM satzmsd WHERE LID = @p0 ORDER BY [Lfd.Nr.] DESC LIMIT 1"
                    End If
                    If SelectedBox(0) = "H" Then

                        query = "SELECT * FROM satzhem WHERE LID = @p0 ORDER BY [Lfd.Nr.] DESC LIMIT 1"
                    End If
                    If Not (toolFamily = "A" Or toolFamily = "B" Or toolFamily = "H" Or toolFamily = "V" Or toolFamily = "M" Or toolFamily = "S" Or toolFamily = "") Then
                        query = "SELECT * FROM satzstahlwille WHERE LID = @p0 ORDER BY [Lfd.Nr.] DESC LIMIT 1"
                    End If
                    Dim cmd3 As SQLiteCommand

                    cmd3 = CreateParameterCommand(query, conn, iID)
                    Dim reader3 As SQLiteDataReader
                    reader3 = cmd3.ExecuteReader

                    ' A log registered without records, for example after a cancel, starts at 1.
                    LFD = "1"
                    ' Each row gives the next number as Lfd.Nr. plus 1. With DESC LIMIT 1 that is
                    ' the highest stored number, so 41 yields LFD 42.
                    While reader3.Read()
                        Try
                            LFD = reader3("Lfd.Nr.")
                        Catch ex As Exception
                            LFD = "1"
                        End Try
                        LFD = CInt(LFD) + 1
                    End While
                    reader3.Close()


                Else
                    query = "INSERT Into logs (TID,Name) VALUES (@p0, @p1)"
                    ' A new log is registered under the tool's ID, and its download starts at
                    ' record 1.
                    Dim cmd0 = CreateParameterCommand(query, conn, toolid, LogFiles(SelectedLogIndex))
                    cmd0.ExecuteNonQuery()

                    LFD = "1"

                End If


            End Using
            ' logId is the log's ID. It is written as LID on every record and on the Bemerkung
            ' update.
            query = "SELECT * FROM logs WHERE Name = @p0 AND TID = @p1"
            Dim reader5 As SQLiteDataReader
            reader5 = CreateParameterCommand(query, conn, LogFiles(SelectedLogIndex), toolid).ExecuteReader
            Dim logId As String
            logId = ""
            While reader5.Read()
                logId = reader5("ID")
            End While
            reader5.Close()
            Try
                ' If the assignment fails, the download starts at record 1.
                currentID = LFD
            Catch ex As Exception
                currentID = 1
            End Try
            reply = " "
            If toolFamily = "A" Or toolFamily = "B" Or toolFamily = "H" Or toolFamily = "V" Or toolFamily = "M" Or toolFamily = "S" Or toolFamily = "" Then
                ' Handshake for the log header: "giveSet", wait for "Ok", send the log name, wait
                ' for "Ok". The following line is stored as the log's Bemerkung and replaces any
                ' earlier value.
                mySerialPort.WriteLine("giveSet")


                Do Until reply = "Ok"
                    reply = mySerialPort.ReadLine()
                Loop
                reply = " "

                mySerialPort.WriteLine(LogFiles(SelectedLogIndex))

                Do Until reply = "Ok"
                    reply = mySerialPort.ReadLine()
                Loop
                reply = ""
                reply = mySerialPort.ReadLine()
                Console.WriteLine("Test")
                Dim query3 = "UPDATE  logs SET Bemerkung = @p0 WHERE ID = @p1"
                Dim cmd4 = CreateParameterCommand(query3, conn, reply, logId)
                cmd4.ExecuteNonQuery()
                Console.WriteLine("Test1")
            End If


            ' Downloads records currentID to vorhandeneSatze. Each pass updates the labels,
            ' requests one record, parses it and stores it in the family's table.
            While currentID <= vorhandeneSatze And stopclick = False

                Dim recordNumber As String = currentID
                ' The time estimate is the remaining count times 0.3, rounded by CInt, then split
                ' into minutes by repeated subtraction of 60. With a count of 300 and currentID 50
                ' it gives 75, shown as "15 s (1min.)".
                Dim remainingTime = vorhandeneSatze - currentID
                remainingTime = CInt(remainingTime * 0.3)
                Select Case My.Settings.Sprache
                    Case 0
                        Me.Invoke(Sub() Label1.Text = "(Used Method ''" + SelectedLog + "'') " + recordNumber + " von " + recordCount)
                    Case 1
                        Me.Invoke(Sub() Label1.Text = "(Used Method ''" + SelectedLog + "'') " + recordNumber + " of " + recordCount)
                    Case 2
                        Me.Invoke(Sub() Label1.Text = "(Méthode utilisée''" + SelectedLog + "'') " + recordNumber + " de " + recordCount)
                End Select
                Me.Invoke(Sub() Label1.Visible = True)
                Me.Invoke(Sub() Label1.Update())
                Dim minuteCount = 0

                While remainingTime >= 60
                    minuteCount = minuteCount + 1
                    remainingTime = remainingTime - 60
                End While
                Select Case My.Settings.Sprache
                    Case 0
                        If minuteCount >= 1 Then
                            Dim Seconds As String = remainingTime
                            Dim Minutes As String = minuteCount
                            Me.Invoke(Sub() Label4.Text = "Rest. Zeit: " + Seconds + " s" + " (" + Minutes + "min.)")
                        Else
                            Dim Seconds As String = remainingTime
                            Me.Invoke(Sub() Label4.Text = "Rest. Zeit: " + Seconds + " s")
                        End If
                    Case 1
                        If minuteCount >= 1 Then
                            Dim Seconds As String = remainingTime
                            Dim Minutes As String = minuteCount
                            Me.Invoke(Sub() Label4.Text = "Remain. Time: " + Seconds + " s" + " (" + Minutes + "min.)")
                        Else
                            Dim Seconds As String = remainingTime
                            Me.Invoke(Sub() Label4.Text = "Remain. Time.: " + Seconds + " s")
                        End If
                    Case 2
                        If minuteCount >= 1 Then
                            Dim Seconds As String = remainingTime
                            Dim Minutes As String = minuteCount
                            Me.Invoke(Sub() Label4.Text = "Durée rest.: " + Seconds + " s" + " (" + Minutes + "min.)")
                        Else
                            Dim Seconds As String = remainingTime
                            Me.Invoke(Sub() Label4.Text = "Durée rest.: " + Seconds + " s")
                        End If

                End Select

                Me.Invoke(Sub() Label4.Visible = True)
                Me.Invoke(Sub() Label4.Update())
                reply = " "

                If toolFamily = "A" Or toolFamily = "B" Or toolFamily = "H" Or toolFamily = "V" Or toolFamily = "M" Or toolFamily = "S" Or toolFamily = "" Then

                    ' Record handshake: "giveSatz", then the log name, then the record number,
                    ' each confirmed with "Ok". The next line is the record itself.
                    mySerialPort.WriteLine("giveSatz")


                    Do Until reply = "Ok"
                        reply = mySerialPort.ReadLine()
                    Loop
                    reply = " "

                    mySerialPort.WriteLine(LogFiles(SelectedLogIndex))
                    Do Until reply = "Ok"
                        reply = mySerialPort.ReadLine()
                    Loop
                    reply = " "

                    mySerialPort.WriteLine(currentID.ToString())

                    Do Until reply = "Ok"
                        reply = mySerialPort.ReadLine()
                    Loop

                    reply = mySerialPort.ReadLine()
                    Console.WriteLine(reply)

                Else

                    ' These tools are read from the opposite end. With a count of 120, currentID 1
                    ' sends "GJD,120" and currentID 120 sends "GJD,001". D3 pads to three digits
                    ' and prints longer numbers in full.
                    Dim currentFormatted = vorhandeneSatze + 1 - currentID


                    If SeriennummerSendenToolStripMenuItem.Checked Then
                        mySerialPort.WriteLine(serialNumber + "GJD," + currentFormatted.ToString("D3"))
                    Else
                        mySerialPort.WriteLine("GJD," + currentFormatted.ToString("D3"))

                    End If
                    reply = ""

                    Do Until reply <> ""
                        reply = mySerialPort.ReadLine()
                    Loop
                    reply = reply.Replace(serialNumber, "")

                End If

                ' The reply is split on both "/" and ",". Up to 31 fields fit, and more raise
                ' IndexOutOfRangeException. Absent fields stay Nothing and are stored as "".
                Dim fixedText(30) As String

                Dim i0 As Integer = 0

                Dim words As String = reply
                Dim separators() As Char = {"/"c, ","c}
                Dim split() = words.Split(separators)
                Dim word As String
                For Each word In split
                    fixedText(i0) = word
                    i0 = i0 + 1
                Next
                ' A reply with fewer than three fields counts as a failed read. A parsed record
                ' resets tryNextID.
                If Not fixedText(2) = Nothing Then
                    tryNextID = 0

                    ' Fields 14 and 16 arrive with "?" in place of "°" and "ü", and are restored
                    ' here.
                    If fixedText(14) = "?" Then fixedText(14) = "°"

                    If fixedText(16) = "Pr?f." Then fixedText(16) = "Prüf."

                    ' Field 23 and field 19 are divided by 10, so "125" in field 23 becomes
                    ' "12.5". Fields 20 to 22 are reformatted through CDbl in the current culture.
                    ' A failed conversion silently stops the remaining ones, so earlier fields
                    ' keep their new form and later ones their raw text.
                    Try
                        Dim corr As Double
                        corr = CDbl(fixedText(23)) / 10
                        Console.WriteLine(corr.ToString("0.0"))
                        fixedText(23) = corr.ToString("0.0")
                        corr = CDbl(fixedText(20))
                        fixedText(20) = corr
                        corr = CDbl(fixedText(21))
                        fixedText(21) = corr
                        corr = CDbl(fixedText(22))
                        fixedText(22) = corr
                        corr = CDbl(fixedText(19)) / 10
                        fixedText(19) = corr.ToString("0.00")
                    Catch ex As Exception

                    End Try

                    ' The satz tables take Lfd.Nr. from field 0 of the tool's record, not from
                    ' currentID. Field 23 fills the tolerance column, and fields 15 to 21 shift
                    ' into the columns that follow.
                    If SelectedBox(0) = "M" Or SelectedBox(0) = "V" Then
                        query = "INSERT Into satz ('Lfd.Nr.','Vorgangsnr.','Datum','Uhrzeit','Ergebnis','Drehrichtung','Drehmoment Ist','Drehmoment Soll','Einheit','Drehwinkel Soll (°)','Drehwinkel Ist (°)','Enddrehmoment','U. Grenzwert','O. Grenzwert','Grenzwerteinheit','+/- Toleranz (%)','Benutzer','Programm','Ges. Drehwinkel (°)','Schraubzeit (s)','Spannung (in Volt)','Frequenz (in Hz)','Motortemperatur (in °C)','LID') VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16, @p17, @p18, @p19, @p20, @p21, @p22, @p23)"
                        Dim cmd1 = CreateParameterCommand(query, conn, fixedText(0), fixedText(1), fixedText(2), fixedText(3), fixedText(4), fixedText(5), fixedText(6), fixedText(7), fixedText(8), fixedText(9), fixedText(10), fixedText(11), fixedText(12), fixedText(13), fixedText(14), fixedText(23), fixedText(15), fixedText(16), fixedText(17), fixedText(18), fixedText(19), fixedText(20), fixedText(21), logId)

                        cmd1.ExecuteNonQuery()
                    End If
                    If SelectedBox(0) = "A" Or SelectedBox(0) = "B" Then
                        query = "INSERT Into satzmad ('Lfd.Nr.','Vorgangsnr.','Datum','Uhrzeit','Ergebnis','Drehrichtung','Drehmoment Ist','Drehmoment Soll','Einheit','Drehwinkel Soll (°)','Drehwinkel Ist (°)','Enddrehmoment','U. Grenzwert','O. Grenzwert','Grenzwerteinheit','+/- Toleranz (%)','Benutzer','Programm','Ges. Drehwinkel (°)','Schraubzeit (s)','Spannung (in Volt)','Akkutemperatur (in °C)','Motortemperatur (in °C)','ICtemperatur (in °C)','Breite (GPS)', 'Länge (GPS)','LID') VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16, @p17, @p18, @p19, @p20, @p21, @p22, @p23, @p24, @p25, @p26)"
                        ' As for satz, except that temperatures come from fields 20 to 22 and the
                        ' GPS coordinates from fields 24 and 25.
                        Dim cmd1 = CreateParameterCommand(query, conn, fixedText(0), fixedText(1), fixedText(2), fixedText(3), fixedText(4), fixedText(5), fixedText(6), fixedText(7), fixedText(8), fixedText(9), fixedText(10), fixedText(11), fixedText(12), fixedText(13), fixedText(14), fixedText(23), fixedText(15), fixedText(16), fixedText(17), fixedText(18), fixedText(19), fixedText(20), fixedText(21), fixedText(22), fixedText(24), fixedText(25), logId)
                        cmd1.ExecuteNonQuery()
                    End If

                    If SelectedBox(0) = "S" Then
                        query = "INSERT Into satzmsd ('Lfd.Nr.','Vorgangsnr.','Datum','Uhrzeit','Ergebnis','Drehrichtung','Gangzahl Soll','Gangzahl Ist','Durchschnittsdrehmoment','Losbrechmoment','Einheit','U. Grenzwert','O. Grenzwert','Grenzwerteinheit','Benutzer','Schieber','Schraubzeit (s)','Spannung (in Volt)','Akkutemperatur (in °C)','Motortemperatur (in °C)','ICtemperatur (in °C)','Breite (GPS)', 'Länge (GPS)','LID') VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16, @p17, @p18, @p19, @p20, @p21, @p22, @p23)"
                        ' The MSD layout reorders fields: 9 and 10 fill the Gangzahl columns, 6
                        ' and 11 the two torques, 8 the unit, and 26 the Schieber column. Fields
                        ' 7, 16, 17 and 23 are not stored.
                        Dim cmd1 = CreateParameterCommand(query, conn, fixedText(0), fixedText(1), fixedText(2), fixedText(3), fixedText(4), fixedText(5), fixedText(9), fixedText(10), fixedText(6), fixedText(11), fixedText(8), fixedText(12), fixedText(13), fixedText(14), fixedText(15), fixedText(26), fixedText(18), fixedText(19), fixedText(20), fixedText(21), fixedText(22), fixedText(24), fixedText(25), logId)
                        cmd1.ExecuteNonQuery()
                    End If
                    If SelectedBox(0) = "H" Then
                        query = "INSERT Into satzhem ('Lfd.Nr.','Vorgangsnr.','Datum','Uhrzeit','Typ','Seriennummer','Ergebnis','Drehmoment Soll','Drehmoment Ist','Einheit','Hübe','LID') VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11)"
                        ' HEM records map fields 0 to 10 directly onto the columns in order.
                        Dim cmd1 = CreateParameterCommand(query, conn, fixedText(0), fixedText(1), fixedText(2), fixedText(3), fixedText(4), fixedText(5), fixedText(6), fixedText(7), fixedText(8), fixedText(9), fixedText(10), logId)
                        cmd1.ExecuteNonQuery()
                    End If


                    ' These records are built here. Lfd.Nr. is currentID, and field 10 is Unix
                    ' seconds. DateTime.ToLocalTime treats the Unspecified 1970 epoch as UTC.
                    ' Conversions here are not caught, so a malformed field ends DoWork with an
                    ' exception.
                    If Not (toolFamily = "A" Or toolFamily = "B" Or toolFamily = "H" Or toolFamily = "V" Or toolFamily = "M" Or toolFamily = "S" Or toolFamily = "") Then
                        Dim record As String()
                        ReDim record(15)
                        record(0) = currentID
                        record(1) = (New DateTime(1970, 1, 1)).AddSeconds(CInt(fixedText(10))).ToLocalTime().ToShortDateString()
                        record(2) = (New DateTime(1970, 1, 1)).AddSeconds(CInt(fixedText(10))).ToLocalTime().ToLongTimeString()
                        ' Torques are divided by 1000, and the tolerance fields 3 and 4 are added
                        ' to the nominal field 2. A nominal of 50000 with a tolerance of 2500
                        ' gives "52.500".
                        record(3) = (CDbl(fixedText(2)) / 1000).ToString("0.000")
                        record(4) = (CDbl(fixedText(1)) / 1000).ToString("0.000")
                        record(5) = ((CDbl(fixedText(2)) + CDbl(fixedText(3))) / 1000).ToString("0.000")
                        record(6) = ((CDbl(fixedText(2)) + CDbl(fixedText(4))) / 1000).ToString("0.000")
                        ' Field 5 is the nominal angle, which the angle tolerances are added to,
                        ' and field 6 the actual angle.
                        record(7) = (CDbl(fixedText(6)) / 10).ToString("0.0")
                        record(8) = (CDbl(fixedText(5)) / 10).ToString("0.0")
                        record(9) = ((CDbl(fixedText(5)) + CDbl(fixedText(7))) / 10).ToString("0.0")
                        record(10) = ((CDbl(fixedText(5)) + CDbl(fixedText(8))) / 10).ToString("0.0")
                        record(11) = fixedText(11)
                        record(12) = fixedText(14)
                        record(13) = fixedText(12)
                        record(14) = fixedText(13)
                        record(15) = logId
                        query = "INSERT Into satzstahlwille ('Lfd.Nr.','Datum','Uhrzeit','Drehmoment Soll','Drehmoment Ist','+ Toleranz Drehmoment','- Toleranz Drehmoment','Drehwinkel Ist (°)','Drehwinkel Soll (°)','+ Toleranz Drehwinkel (°)','- Toleranz Drehwinkel (°)','Ergebnis','Einheit','Modus','Methode','LID') VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15)"
                        ' The record array is passed as the ParamArray, so its indexes 0 to 15
                        ' become @p0 to @p15.
                        Dim cmd1 = CreateParameterCommand(query, conn, record)
                        cmd1.ExecuteNonQuery()
                    End If

                    ' currentID advances here only after a record has been parsed.
                    currentID += 1

                Else

                    tryNextID += 1

                End If
                ' tryNextID is reset only by a parsed record. After 11 consecutive failures, every
                ' further failed record is skipped at once instead of retried.
                If tryNextID > 10 Then
                    currentID += 1
                End If

                Thread.Sleep(1)

            End While
            SelectedLogIndex = SelectedLogIndex + 1
        End While

        ' Both protocols get "Exit" after the last log or after a stop.
        mySerialPort.WriteLine("Exit")

        Select Case My.Settings.Sprache
            Case 0
                Me.Invoke(Sub() Label1.Text = "Fertig")
            Case 1
                Me.Invoke(Sub() Label1.Text = "Done")
            Case 2
                Me.Invoke(Sub() Label1.Text = "Fait")
        End Select
        Me.Invoke(Sub() Label1.Visible = True)
        Me.Invoke(Sub() Label1.Update())
        conn.Close()

        Me.Invoke(Sub() Button4.Visible = False)
        Me.Invoke(Sub() Label4.Visible = False)

        Me.Invoke(Sub() RefreshBox(serialNumber))
        ' RefreshLog receives the last ComboBox2 entry. An empty ComboBox2 makes Items(-1) throw.
        Me.Invoke(Sub() RefreshLog(ComboBox2.Items(ComboBox2.Items.Count - 1), serialNumber))

        Me.Invoke(Sub() Label1.Visible = False)
        Me.Invoke(Sub() Label4.Visible = False)
        Me.Invoke(Sub() Button4.Visible = False)

        ' Label1 was hidden just above, so the cancel message has to make it visible again.
        If stopclick = True Then
            Select Case My.Settings.Sprache
                Case 0
                    Me.Invoke(Sub() Label1.Text = "Laden der Daten abgebrochen")
                Case 1
                    Me.Invoke(Sub() Label1.Text = "Download canceled")
                Case 2
                    Me.Invoke(Sub() Label1.Text = "Téléchargement annulé")
            End Select

            Me.Invoke(Sub() Label1.Visible = True)
            Me.Invoke(Sub() Label1.Update())
        End If


        ' CancelAsync only marks the worker as cancellation-pending. DoWork ends when this method
        ' returns.
        BackgroundWorker1.CancelAsync()

    End Sub

    ''' <summary>
    ''' Shows the connected tool (serialNumber) in the tool box and names it in Label1.
    ''' </summary>
    Private Sub updateToolBox()
        ComboBox1.Text = serialNumber
        Label1.Text = "Gerät " & serialNumber & " verbunden"
    End Sub

    ''' <summary>
    ''' English variant of updateToolBox. Like the other two, DoWork reaches it through Me.Invoke
    ''' because it changes controls.
    ''' </summary>
    Private Sub updateToolBox_En()
        ComboBox1.Text = serialNumber
        Label1.Text = "Tool " & serialNumber & " connected"
    End Sub

    ''' <summary>
    ''' French variant of updateToolBox. ComboBox1 receives the same serial number.
    ''' </summary>
    Private Sub updateToolBox_Fr()
        ComboBox1.Text = serialNumber
        Label1.Text = "Outil " & serialNumber & " connecté"
    End Sub

    Private Function CreateParameterCommand(query As String, conn As SQLiteConnection, ParamArray values() As String) As SQLiteCommand
        Dim command As New SQLiteCommand(query, conn)
        For index As Integer = 0 To values.Length - 1
            command.Parameters.AddWithValue("@p" & index, If(values(index), ""))
        Next
        Return command
    End Function
End Class
