' Lists the serial ports present in the port menu and loads a tool's description and log names
' from the local SQLite database into the form's controls. The port handler checks and applies the
' saved port only when it appears in the list. RefreshBox looks up a tool's ID by its name, then
' uses that ID for both the description query and the Logs query.
Imports System.Data.SQLite
Partial Public Class MED_Datalogger
    Inherits System.Windows.Forms.Form

    Public Shared Sub changeLabelText(ByVal Label1 As Label, ByVal labelText As String)
        ' Invoke runs the assignment on the thread that owns the label, so this can be called from
        ' a worker thread.
        Label1.Invoke(Sub() Label1.Text = labelText)
    End Sub


    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        stopclick = True
    End Sub
    Private Sub PortWählenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PortWählenToolStripMenuItem.Click
        PortWählenToolStripMenuItem.DropDownItems.Clear()
        Dim myPortNames As Array
        myPortNames = IO.Ports.SerialPort.GetPortNames()
        Array.Sort(myPortNames)
        For Each myPortName As Object In myPortNames
            ' Each new port item gets its Click wired to OptionClick.
            AddHandler CType(PortWählenToolStripMenuItem.DropDownItems.Add(myPortName), ToolStripItem).Click, AddressOf OptionClick
        Next
        Try
            ' This throws when fewer than two ports are listed, so the catch clears ComboBox1
            ' without applying the saved port.
            itemClicked = PortWählenToolStripMenuItem.DropDownItems(1)
            ' First throws when the saved port is not listed, which skips the check mark and the
            ' port assignment.
            itemClicked = PortWählenToolStripMenuItem.DropDownItems.Cast(Of ToolStripItem)().First(Function(i) i.Text = My.Settings.Port)
            itemClicked.CheckState = System.Windows.Forms.CheckState.Checked
            mySerialPort.PortName = My.Settings.Port
            ComboBox1.Text = ""
        Catch ex As Exception
            ComboBox1.Text = ""
        End Try
    End Sub
    Private Sub RefreshBox(ByVal Name As String)
        ' Under Mono an emptied grid that was scrolled right fails to paint; moving to the first
        ' cell first scrolls it back.
        If TransparentDataGridView1.Rows.Count > 0 Then TransparentDataGridView1.CurrentCell = TransparentDataGridView1(0, 0)
        TransparentDataGridView1.DataSource = Nothing
        TransparentDataGridView1.Refresh()
        ComboBox2.Text = ""
        ComboBox2.Items.Clear()
        ComboBox1.Text = Name
        Dim cnn As SQLiteConnection = New SQLiteConnection("Data Source=medlog.sqlite;Version=3")
        cnn.Open()
        Dim sql As String = "SELECT * FROM tools WHERE Tool= @Tool"
        Dim command As SQLiteCommand
        Dim reader As SQLiteDataReader
        command = New SQLiteCommand(sql, cnn)
        command.Parameters.AddWithValue("@Tool", Name)
        reader = command.ExecuteReader()
        Dim ID As String = Nothing
        While reader.Read
            ' If several rows share the name, the last one's ID wins. If no row matches, ID stays
            ' Nothing and the later queries match nothing.
            ID = CStr(reader("ID"))
        End While
        reader.Close()
        sql = "SELECT * FROM tools WHERE ID = @ID"
        command = New SQLiteCommand(sql, cnn)
        command.Parameters.AddWithValue("@ID", ID)
        reader = command.ExecuteReader()
        RichTextBox1.Clear()


        While reader.Read
            Try
                ' The empty catch skips values CStr cannot convert, such as NULL.
                RichTextBox1.AppendText(CStr(reader("Bezeichnung")))
            Catch ex As Exception
            End Try
        End While
        reader.Close()

        ' Logs rows belong to a tool through TID.
        sql = "SELECT * FROM Logs WHERE TID= @ID"
        command = New SQLiteCommand(sql, cnn)
        command.Parameters.AddWithValue("@ID", ID)
        reader = command.ExecuteReader()
        ComboBox2.Items.Clear()

        While reader.Read
            ComboBox2.Items.Add(reader("Name"))
        End While
        reader.Close()
        cnn.Close()
    End Sub

End Class
