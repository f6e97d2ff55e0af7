''' <summary>
''' What talks to the tool, here its stand-in on a pseudo-terminal: download, cancel, closing
''' files, clock, firmware update and the serial number prefix.
''' </summary>
Public Class ToolTests

    ''' <summary>
    ''' Numbers first to last inclusive; first 1 and last 3 give records 1, 2 and 3.
    ''' </summary>
    Private Shared Function Records(family As Char, first As Integer, last As Integer) As String()
        Return Enumerable.Range(first, last - first + 1).Select(Function(n) ToolStandIn.Record(family, n)).ToArray()
    End Function

    ''' <summary>
    ''' Presses "Daten laden", confirms the prompt and waits until the records are coming in.
    ''' </summary>
    Friend Shared Sub StartLoad(ui As Ui)
        ui.Run(Sub() ui.Form.Button3.PerformClick())
        Ui.Press("OK", shows:="Datentransfer am Gerät aktivieren!")
        ' Also stops waiting when the worker has already finished, as for a short log or a failed
        ' download, where Label4 may never show.
        Ui.WaitFor(Function() ui.Form.Label4.Visible OrElse Not ui.Form.BackgroundWorker1.IsBusy)
    End Sub

    Private Shared Sub Load(ui As Ui)
        StartLoad(ui)
        ' Load returns only when the download has ended, so stored rows can be queried right
        ' after.
        ui.WaitIdle()
    End Sub

    <Fact>
    Public Sub LoadStoresTheToolItsLogsAndRecordsAndAfterwardsOnlyNewRecords()
        Using tool As New ToolStandIn("M123456", ToolStandIn.Log("LOG1.LOG", {"Drehmoment 100 Nm"}.Concat(Records("M"c, 1, 3)).ToArray()), ToolStandIn.Log("LOG2.LOG", {"Winkel 30°"}.Concat(Records("M"c, 1, 2)).ToArray())),
              ui As New Ui(port:=ToolStandIn.Port)
            ' The tool is not ready at first: it answers the serial number and log list queries
            ' once with an empty line.
            File.WriteAllLines(tool.Memory("busy"), {"Serial", "Log"})
            Load(ui)
            Assert.Equal({"M123456"}, ui.Form.ComboBox1.Items.Cast(Of String)())
            Assert.Equal({"LOG1.LOG", "LOG2.LOG"}, ui.Form.ComboBox2.Items.Cast(Of String)())
            ' The last log downloaded ends up selected.
            Assert.Equal("LOG2.LOG", ui.Form.ComboBox2.Text)
            ' The grid shows the selected LOG2.LOG, which has two records.
            Assert.Equal(2, ui.Form.TransparentDataGridView1.Rows.Count)
            Dim stored = ui.Query("SELECT s.* FROM satz s JOIN logs l ON s.LID = l.ID WHERE l.Name = 'LOG1.LOG' ORDER BY [Lfd.Nr.]")
            Assert.Equal({1L, 2L, 3L}, stored.Rows.Cast(Of DataRow)().Select(Function(r) CLng(r("Lfd.Nr."))))
            Assert.Equal("°", stored.Rows(0)("Grenzwerteinheit"))
            Assert.Equal("Prüf.", stored.Rows(0)("Programm"))
            ' Expected values are formatted in the current culture, so these checks hold whatever
            ' decimal separator the machine uses.
            Assert.Equal((14.5).ToString("0.00"), stored.Rows(0)("Spannung (in Volt)"))
            Assert.Equal((5.0).ToString("0.0"), stored.Rows(0)("+/- Toleranz (%)"))
            ' The log's first line, its settings line, is stored as its remark.
            Assert.Equal("Drehmoment 100 Nm", ui.Query("SELECT Bemerkung FROM logs WHERE Name = 'LOG1.LOG'").Rows(0)(0))

            ' LOG2.LOG left registered without records, as a cancel leaves it, and another tool's
            ' log of the same name.
            ui.Query("DELETE FROM satz WHERE LID = (SELECT ID FROM logs WHERE Name = 'LOG2.LOG')")
            ' Another tool's log with the same name must not keep LOG2.LOG of M123456 from being
            ' downloaded again.
            ui.Store("M654321", "LOG2.LOG", "", "satz", DatabaseTests.SatzRow(1))
            ' The tool's LOG1.LOG grows from three records to five.
            tool.WriteLog("LOG1.LOG", {"Drehmoment 100 Nm"}.Concat(Records("M"c, 1, 5)).ToArray())
            Load(ui)
            ' 5 LOG1 records, 2 LOG2 records fetched again and 1 of the other tool make 8; storing
            ' LOG1 again in full or skipping LOG2 would give another count.
            Assert.Equal(8L, ui.Query("SELECT COUNT(*) FROM satz").Rows(0)(0))
            Assert.Equal("LOG2.LOG", ui.Form.ComboBox2.Text)
            Assert.Equal(2, ui.Form.TransparentDataGridView1.Rows.Count)
            ' Only records 4 and 5 were added to LOG1.LOG.
            Assert.Equal(5L, ui.Query("SELECT MAX([Lfd.Nr.]) FROM satz s JOIN logs l ON s.LID = l.ID WHERE l.Name = 'LOG1.LOG'").Rows(0)(0))
        End Using
    End Sub

    <Fact>
    Public Sub EveryFamilyIsStoredInItsTable()
        For Each family In {Tuple.Create("B123456", "satzmad"), Tuple.Create("S123456", "satzmsd"), Tuple.Create("H123456", "satzhem")}
            Using tool As New ToolStandIn(family.Item1, ToolStandIn.Log("LOG1.LOG", {"Einstellung"}.Concat(Records(family.Item1(0), 1, 2)).ToArray())),
                  ui As New Ui(port:=ToolStandIn.Port)
                Load(ui)
                Dim stored = ui.Query("SELECT * FROM " & family.Item2 & " ORDER BY [Lfd.Nr.]")
                Assert.Equal(2, stored.Rows.Count)
                Assert.Equal("15.12.2026", stored.Rows(1)("Datum"))
                Assert.Equal(2, ui.Form.TransparentDataGridView1.Rows.Count)
                Select Case family.Item2
                    Case "satzmad"
                        Assert.Equal("48.137154", stored.Rows(0)("Breite (GPS)"))
                        Assert.Equal("11.576124", stored.Rows(0)("Länge (GPS)"))
                        Assert.Equal("50", stored.Rows(0)("Akkutemperatur (in °C)"))
                        Assert.Equal("31", stored.Rows(0)("ICtemperatur (in °C)"))
                    Case "satzmsd"
                        Assert.Equal("12", stored.Rows(1)("Gangzahl Ist").ToString())
                        Assert.Equal("S1", stored.Rows(1)("Schieber"))
                    Case "satzhem"
                        Assert.Equal("SN2", stored.Rows(1)("Seriennummer"))
                        Assert.Equal("202", stored.Rows(1)("Drehmoment Ist").ToString())
                End Select
            End Using
        Next
    End Sub

    <Fact>
    Public Sub TheOtherProtocolLoadsWithAndWithoutTheSerialNumberWhichIsKept()
        Using region As New Region(zone:="Pacific/Kiritimati"),
              tool As New ToolStandIn("X-Wrench", ToolStandIn.Log("STANDARD.LOG", {""}.Concat(Records("X"c, 1, 2)).ToArray())),
              ui As New Ui(port:=ToolStandIn.Port)
            ' The tool name is set before loading, as in every X-Wrench test here.
            ui.Run(Sub() ui.Form.ComboBox1.Text = "X-Wrench")
            Load(ui)
            Dim stored = ui.Query("SELECT * FROM satzstahlwille ORDER BY [Lfd.Nr.]")
            Assert.Equal(2, stored.Rows.Count)
            ' Record 2 sends 25002, stored as 25.002.
            Assert.Equal((25.002).ToString("0.000"), stored.Rows(1)("Drehmoment Ist"))
            ' 25000 plus 1500 gives 26500, stored as 26.5.
            Assert.Equal((26.5).ToString("0.000"), stored.Rows(1)("+ Toleranz Drehmoment"))
            ' 900 and 905 are stored as 90.0 and 90.5.
            Assert.Equal((90.0).ToString("0.0"), stored.Rows(1)("Drehwinkel Soll (°)"))
            Assert.Equal((90.5).ToString("0.0"), stored.Rows(1)("Drehwinkel Ist (°)"))
            ' 10:00:02 UTC is just past midnight on the next day at UTC+14.
            Assert.Equal(New Date(2026, 12, 16).ToShortDateString(), stored.Rows(1)("Datum"))
            Assert.Equal(New Date(2026, 12, 16, 0, 0, 2).ToLongTimeString(), stored.Rows(1)("Uhrzeit"))
            Assert.Equal("Drehmoment", stored.Rows(1)("Modus"))

            ui.Run(Sub() ui.Form.SeriennummerSendenToolStripMenuItem.PerformClick())
            ' The click sets Daptiq to 1 in the settings.
            Assert.Equal(1, Ui.Settings.Daptiq)
            tool.WriteLog("STANDARD.LOG", {""}.Concat(Records("X"c, 1, 3)).ToArray())
            Load(ui)
            ' A third record on the tool adds only Lfd.Nr. 3; records 1 and 2 are not stored
            ' twice.
            Assert.Equal({1L, 2L, 3L}, ui.Query("SELECT [Lfd.Nr.] FROM satzstahlwille ORDER BY [Lfd.Nr.]").Rows.Cast(Of DataRow)().Select(Function(r) CLng(r(0))))
            Assert.Equal((25.003).ToString("0.000"), ui.Query("SELECT [Drehmoment Ist] FROM satzstahlwille WHERE [Lfd.Nr.] = 3").Rows(0)(0))

            ' The setting survives a restart, shown by the checked menu item.
            ui.Restart()
            Assert.True(ui.Form.SeriennummerSendenToolStripMenuItem.Checked)
        End Using
    End Sub

    <Fact>
    Public Sub CancelStopsTheDownloadAfterTheCurrentRecord()
        ' 2000 records keep the download going long enough for the cancel to land mid-transfer.
        Using tool As New ToolStandIn("M123456", ToolStandIn.Log("LOG1.LOG", {"Einstellung"}.Concat(Records("M"c, 1, 2000)).ToArray())),
              ui As New Ui(port:=ToolStandIn.Port)
            StartLoad(ui)
            ui.Run(Sub() ui.Form.Button4.PerformClick())
            ui.WaitIdle()
            Dim count = CLng(ui.Query("SELECT COUNT(*) FROM satz").Rows(0)(0))
            ' At least one record but not all 2000 were stored.
            Assert.InRange(count, 1L, 1999L)
            Assert.Equal("Laden der Daten abgebrochen", ui.Form.Label1.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ClosingTheSelectedFileDeletesItOnTheToolAndMarksItClosed()
        Using tool As New ToolStandIn("M123456", ToolStandIn.Log("LOG1.LOG", {"Einstellung"}.Concat(Records("M"c, 1, 2)).ToArray()), ToolStandIn.Log("LOG2.LOG", {"Einstellung"}.Concat(Records("M"c, 1, 2)).ToArray())),
              ui As New Ui(port:=ToolStandIn.Port)
            Load(ui)
            CloseSelected(ui, "M123456", "LOG1.LOG")
            Ui.WaitFor(Function() tool.LogNames().SequenceEqual({"LOG2.LOG"}))
            Dim closed = ui.Query("SELECT Name, Geschlossen FROM logs ORDER BY ID")
            ' A closed log keeps its name followed by "_", more text and "_G", and Geschlossen is
            ' "G".
            Assert.Matches("^LOG1\.LOG_.+_G$", closed.Rows(0)("Name").ToString())
            Assert.Equal("G", closed.Rows(0)("Geschlossen"))
            Assert.Equal("LOG2.LOG", closed.Rows(1)("Name"))
            ' The renamed log is still listed under its new name.
            Assert.Equal(closed.Rows(0)("Name"), ui.Form.ComboBox2.Items(0))
        End Using
        Using tool As New ToolStandIn("X-Wrench", ToolStandIn.Log("STANDARD.LOG", {"Einstellung"}.Concat(Records("X"c, 1, 2)).ToArray())),
              ui As New Ui(port:=ToolStandIn.Port)
            ui.Run(Sub() ui.Form.ComboBox1.Text = "X-Wrench")
            Load(ui)
            CloseSelected(ui, "X-Wrench", "STANDARD.LOG")
            ' For X-Wrench the file stays on the tool with only its first line left, not removed.
            Ui.WaitFor(Function() File.ReadAllLines(Path.Combine(tool.Folder, "logs", "STANDARD.LOG")).SequenceEqual({"Einstellung"}))
            Assert.Matches("^STANDARD\.LOG_.+_G$", ui.Query("SELECT Name FROM logs").Rows(0)(0).ToString())
        End Using
    End Sub

    Private Shared Sub CloseSelected(ui As Ui, tool As String, log As String)
        ui.Pick(tool, log)
        Dim pressed = Ui.Begin(Sub() ui.Form.Button2.PerformClick())
        Ui.Press("OK", shows:="Logdatei wird NUR vom Gerät gelöscht.")
        Ui.Finish(pressed)
    End Sub

    <Fact>
    Public Sub ClosingAllFilesConnectsAndClosesEveryLog()
        Using tool As New ToolStandIn("M123456", ToolStandIn.Log("LOG1.LOG", {"Einstellung"}.Concat(Records("M"c, 1, 2)).ToArray()), ToolStandIn.Log("LOG2.LOG", {"Einstellung"}.Concat(Records("M"c, 1, 2)).ToArray())),
              ui As New Ui(port:=ToolStandIn.Port)
            Load(ui)
            ui.Restart()
            ui.Pick("M123456")
            Dim pressed = Ui.Begin(Sub() ui.Form.AlleDateienSchließenToolStripMenuItem.PerformClick())
            ' Cancel leaves both logs on the tool and their names in the database unchanged.
            Ui.Press("Cancel", shows:="Logdatei wird NUR vom Gerät gelöscht.")
            Ui.Finish(pressed)
            Assert.Equal({"LOG1.LOG", "LOG2.LOG"}, tool.LogNames())
            Assert.Equal({"LOG1.LOG", "LOG2.LOG"}, ui.Query("SELECT Name FROM logs ORDER BY ID").Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString()))

            pressed = Ui.Begin(Sub() ui.Form.AlleDateienSchließenToolStripMenuItem.PerformClick())
            Ui.Press("OK", shows:="Logdatei wird NUR vom Gerät gelöscht.")
            ' Here, after the confirmation, the transfer prompt is also shown and answered.
            Ui.Press("OK", shows:="Datentransfer am Gerät aktivieren!")
            Ui.Finish(pressed)
            ' Both logs are gone from the tool before the database is checked.
            Ui.WaitFor(Function() tool.LogNames().Length = 0)
            Assert.All(ui.Query("SELECT Name, Geschlossen FROM logs").Rows.Cast(Of DataRow)(), Sub(r)
                                                                                                     Assert.Matches("^LOG[12]\.LOG_.+_G$", r("Name").ToString())
                                                                                                     Assert.Equal("G", r("Geschlossen"))
                                                                                                 End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub TheClockIsSetOnBothProtocols()
        For Each tool In {"M123456", "X-Wrench"}
            ' X-Wrench is tried without and with the serial number sent, M123456 once.
            For Each sendSerial In If(tool = "M123456", {False}, {False, True})
                ' On a PC with German regional settings.
                Using region As New Region(culture:="de-DE"),
                      standIn As New ToolStandIn(tool, ToolStandIn.Log("STANDARD.LOG", {""})),
                      ui As New Ui(port:=ToolStandIn.Port)
                    ' The serial number setting is switched before the tool is chosen.
                    If sendSerial Then ui.Run(Sub() ui.Form.SeriennummerSendenToolStripMenuItem.PerformClick())
                    ui.Run(Sub() ui.Form.ComboBox1.Text = tool)
                    Dim pressed = Ui.Begin(Sub() ui.Form.UhrstellenToolStripMenuItem.PerformClick())
                    Ui.Press("OK", shows:="Datentransfer am Gerät aktivieren!")
                    Ui.Finish(pressed)
                    Assert.Equal("Uhr gestellt.", ui.Form.Label1.Text)
                    Dim clock As Date
                    ' The written clock is parsed in the current culture, German here, and waited
                    ' for until it parses.
                    Ui.WaitFor(Function() File.Exists(standIn.Memory("clock")) AndAlso Date.TryParse(File.ReadAllText(standIn.Memory("clock")), clock))
                    ' Within ten seconds before and one after now.
                    Assert.InRange(clock, Date.Now.AddSeconds(-10), Date.Now.AddSeconds(1))
                    ' Every reply has been awaited: none is left over for the next command.
                    Threading.Thread.Sleep(500)
                    Assert.Equal(0, ui.Port.BytesToRead)
                End Using
            Next
        Next
    End Sub

    <Fact>
    Public Sub TheFirmwareGoesToTheToolInBlocksOnlyWithThePassword()
        Using tool As New ToolStandIn("M123456"), ui As New Ui(port:=ToolStandIn.Port)
            ' 1300 bytes with a repeating pattern, so a dropped or shifted byte fails the
            ' comparison.
            Dim image = Enumerable.Range(0, 1300).Select(Function(i) CByte((i * 7) Mod 256)).ToArray()
            Dim file = Path.Combine(ui.Folder, "firmware.bin")
            IO.File.WriteAllBytes(file, image)

            Dim pressed = Ui.Begin(Sub() ui.Form.SoftwareaktualisierenToolStripMenuItem.PerformClick())
            Ui.Type("falsch", "OK")
            Ui.Press("OK", shows:="Kennwort falsch!")
            Ui.Finish(pressed)
            ' A wrong password starts no transfer.
            Assert.False(ui.Form.BackgroundWorker2.IsBusy)

            pressed = Ui.Begin(Sub() ui.Form.SoftwareaktualisierenToolStripMenuItem.PerformClick())
            Ui.Type("<UpdatePassword>", "OK")
            Ui.Type(file, "Open")
            ' The click is awaited here, before the transfer prompt is answered, unlike the other
            ' commands that show it.
            Ui.Finish(pressed)
            Ui.Press("OK", shows:="Datentransfer am Gerät aktivieren!")
            ui.WaitIdle()
            Ui.WaitFor(Function() IO.File.Exists(tool.Memory("firmware.bin")) AndAlso IO.File.ReadAllBytes(tool.Memory("firmware.bin")).SequenceEqual(image))
            Assert.Equal("Update abgeschlossen.", ui.Form.Label1.Text)
            ' The progress label shows the whole image sent.
            Assert.Equal("Übertragen: 100 %", ui.Form.Label4.Text)
        End Using
    End Sub

End Class
