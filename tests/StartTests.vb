''' <summary>
''' Start, port choice, exit and resize.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub StartMakesTheTablesListsTheStoredToolsInTheSavedLanguage()
        ' Language 1 expects the English texts asserted below.
        Using ui As New Ui(language:=1)
            Dim tables = ui.Query("SELECT name FROM sqlite_master WHERE type = 'table'").Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString())
            ' Subset, since the tables must exist after start, before anything is stored, while
            ' other tables may exist too.
            Assert.Subset(New HashSet(Of String)(tables), New HashSet(Of String)({"tools", "logs", "satz", "satzmad", "satzhem", "satzmsd", "satzstahlwille"}))
            ui.Store("M123456", "LOG1.LOG", "", "satz")
            ui.Store("X-Wrench", "STANDARD.LOG", "", "satzstahlwille")
            ' The tool list is only checked after Restart, with both stored tools in order.
            ui.Restart()
            Assert.Equal({"M123456", "X-Wrench"}, ui.Form.ComboBox1.Items.Cast(Of String)())
            Assert.Equal("Load file", ui.Form.Button3.Text)
            Assert.Equal("Tool:", ui.Form.Label2.Text)
            Assert.Equal("Select COM", ui.Form.PortWählenToolStripMenuItem.Text)
            ' Exactly one language item is checked.
            Assert.True(ui.Form.EnglischToolStripMenuItem.Checked)
            Assert.False(ui.Form.DeutschToolStripMenuItem.Checked)
        End Using
    End Sub

    <Fact>
    Public Sub ThePortChosenIsUsedAndKeptAfterARestart()
        Using tool As New ToolStandIn("M123456"), ui As New Ui()
            ui.Run(Sub() ui.Form.PortWählenToolStripMenuItem.PerformClick())
            Dim item = ui.Run(Function() ui.Form.PortWählenToolStripMenuItem.DropDownItems.Cast(Of ToolStripMenuItem)().First(Function(i) i.Text = ToolStandIn.Port))
            ui.Run(Sub() item.PerformClick())
            Assert.True(item.Checked)
            Assert.Equal(ToolStandIn.Port, Ui.Settings.Port)
            ui.Restart()
            ' After Restart the saved port is the only checked item.
            Dim checkedItems = ui.Form.PortWählenToolStripMenuItem.DropDownItems.Cast(Of ToolStripMenuItem)().Where(Function(i) i.Checked)
            Assert.Equal({ToolStandIn.Port}, checkedItems.Select(Function(i) i.Text))
        End Using
    End Sub

    <Fact>
    Public Sub ThePicturesFollowTheRightEdgeAndHideWhenTheWindowIsNarrow()
        Using ui As New Ui()
            ' Setting Width does not change the size of a maximized window, so the form is made
            ' normal first.
            ui.Run(Sub() ui.Form.WindowState = FormWindowState.Normal)
            ui.Run(Sub() ui.Form.Left = 200)
            For Each width In {1300, 1200, 1100}
                ui.Run(Sub() ui.Form.Width = width)
                ' At 1300 PictureBox1 sits at 975 and PictureBox2 at 865, both shown; at 1200
                ' PictureBox2 hides, being under 1250; at 1100 both hide.
                Assert.Equal(ui.Form.Width - 325, ui.Form.PictureBox1.Left)
                Assert.Equal(ui.Form.Width - 435, ui.Form.PictureBox2.Left)
                Assert.Equal(width >= 1250, ui.Form.PictureBox2.Visible)
                Assert.Equal(width >= 1150, ui.Form.PictureBox1.Visible)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ExitIsRefusedWhileADownloadRuns()
        ' 2000 records keep the download running while both exit controls are tried.
        Dim records = Enumerable.Range(1, 2000).Select(Function(n) ToolStandIn.Record("M"c, n))
        Using tool As New ToolStandIn("M123456", ToolStandIn.Log("LOG1.LOG", {"Einstellung"}.Concat(records).ToArray())),
              ui As New Ui(port:=ToolStandIn.Port)
            ToolTests.StartLoad(ui)
            For Each exitControl As Action In {Sub() ui.Form.Button1.PerformClick(), Sub() ui.Form.ExitToolStripMenuItem.PerformClick()}
                Dim pressed = Ui.Begin(exitControl)
                ' Each exit control shows this refusal instead of closing.
                Ui.Press("OK", shows:="Funktion nicht möglich. Datentransfer aktiv. Mit Abbrechen Datentransfer beenden.")
                Ui.Finish(pressed)
            Next
            Assert.True(ui.Form.BackgroundWorker1.IsBusy)
            Assert.True(ui.Form.Visible)
            ' Button4 cancels the download so the form can close when disposed.
            ui.Run(Sub() ui.Form.Button4.PerformClick())
        End Using
    End Sub

End Class
