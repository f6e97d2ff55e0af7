' Prepares the main window and, when a tool is picked, fills in what the database knows about it.
' On load the form reads My.Settings to set the serial-number option, apply one of three UI
' languages and preselect the saved serial port. It then makes sure every table in the local
' medlog.sqlite file exists and lists the stored tools in ComboBox1. Choosing a tool there runs
' three queries against the same file: tool name to ID, ID to description, and ID to the names of
' its log files in ComboBox2. That handler relies on Load having created the tools and logs tables
' first, and each handler opens and closes its own connection.
Partial Public Class MED_Datalogger
    Inherits System.Windows.Forms.Form

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The grid starts hidden; nothing in this method shows it again.
        TransparentDataGridView1.Visible = False

        ' Only the exact value 1 ticks the menu item; any other stored value leaves it unticked.
        If (My.Settings.Daptiq = 1) Then
            SeriennummerSendenToolStripMenuItem.Checked = True
        Else
            SeriennummerSendenToolStripMenuItem.Checked = False
        End If


        ' Both images are placed from the form's right edge. With Me.Right at 1000, PictureBox1
        ' lands at 675 and PictureBox2 at 565, which keeps PictureBox2 110 pixels to the left of
        ' PictureBox1.
        PictureBox1.Left = Me.Right - 325
        PictureBox2.Left = Me.Right - 435

        ' Each case ticks exactly one language item and overwrites every caption. A stored value
        ' other than 0, 1 or 2 matches no case, so the designer captions stay and no language is
        ' ticked.
        Select Case My.Settings.Sprache
            Case 0
                DeutschToolStripMenuItem.CheckState = CheckState.Checked
                EnglischToolStripMenuItem.CheckState = CheckState.Unchecked
                FrenchToolStripMenuItem.CheckState = CheckState.Unchecked

                Label2.Text = "Gerät:"
                Label3.Text = "Datei:"
                ComboBox1.Text = "Gerät Wählen"
                ComboBox2.Text = "Datei Wählen"
                Button1.Text = "Beenden"
                Button2.Text = "Ausgewählte Datei schließen"
                Button3.Text = "Daten laden"
                Button4.Text = "Abbrechen"
                MenüToolStripMenuItem.Text = "Datei"
                DruckenToolStripMenuItem.Text = "Drucken"
                ExportierenToolStripMenuItem.Text = "Exportieren"
                UhrstellenToolStripMenuItem.Text = "Uhr synchronisieren"
                SoftwareaktualisierenToolStripMenuItem.Text = "Softwareaktualisieren"

                SpracheToolStripMenuItem.Text = "Sprache"
                DeutschToolStripMenuItem.Text = "Deutsch"
                EnglischToolStripMenuItem.Text = "Englisch"
                FrenchToolStripMenuItem.Text = "Französisch"
                ExitToolStripMenuItem.Text = "Beenden"

                EinstellungenToolStripMenuItem.Text = "Bearbeiten"
                PortWählenToolStripMenuItem.Text = "Port Wählen"
                InformationToolStripMenuItem.Text = "Info"
                LogBeschreibungEingebenToolStripMenuItem.Text = "Gerätebeschreibung eingeben"
                DateibeschreibungEingebenToolStripMenuItem.Text = "Dateibeschreibung eingeben"
                DateiAusDatenbankLöschenToolStripMenuItem.Text = "Datei aus Datenbank löschen"
                AlleDateienSchließenToolStripMenuItem.Text = "Alle Datein schließen"
                KopfdatenÄndernToolStripMenuItem.Text = "Kopfdaten ändern"
                AlleIncsvToolStripMenuItem.Text = "alle in .csv"
                AlleInxlsxToolStripMenuItem.Text = "alle in .xlsx"
                AlleInpdfToolStripMenuItem.Text = "alle in .pdf"
            Case 1
                DeutschToolStripMenuItem.CheckState = CheckState.Unchecked
                EnglischToolStripMenuItem.CheckState = CheckState.Checked
                FrenchToolStripMenuItem.CheckState = CheckState.Unchecked

                Label2.Text = "Tool:"
                Label3.Text = "File:"
                ComboBox1.Text = "Select tool"
                ComboBox2.Text = "Select file"
                Button1.Text = "Exit"
                Button2.Text = "Close selected file"
                Button3.Text = "Load file"
                Button4.Text = "Cancel"
                MenüToolStripMenuItem.Text = "File"
                DruckenToolStripMenuItem.Text = "Print"
                ExportierenToolStripMenuItem.Text = "Export"
                UhrstellenToolStripMenuItem.Text = "Set RTC"
                SoftwareaktualisierenToolStripMenuItem.Text = "Software update"

                SpracheToolStripMenuItem.Text = "Language"
                DeutschToolStripMenuItem.Text = "German"
                EnglischToolStripMenuItem.Text = "English"
                FrenchToolStripMenuItem.Text = "French"
                ExitToolStripMenuItem.Text = "Exit"

                EinstellungenToolStripMenuItem.Text = "Edit"
                PortWählenToolStripMenuItem.Text = "Select COM"
                InformationToolStripMenuItem.Text = "Info"
                LogBeschreibungEingebenToolStripMenuItem.Text = "Enter tool description"
                DateibeschreibungEingebenToolStripMenuItem.Text = "Enter file description"
                DateiAusDatenbankLöschenToolStripMenuItem.Text = "Delete File from Database"
                AlleDateienSchließenToolStripMenuItem.Text = "Close all files"
                KopfdatenÄndernToolStripMenuItem.Text = "Change header"
                AlleIncsvToolStripMenuItem.Text = "all in .csv"
                AlleInxlsxToolStripMenuItem.Text = "all in .xlsx"
                AlleInpdfToolStripMenuItem.Text = "all in .pdf"
            Case 2
                DeutschToolStripMenuItem.CheckState = CheckState.Unchecked
                EnglischToolStripMenuItem.CheckState = CheckState.Unchecked
                FrenchToolStripMenuItem.CheckState = CheckState.Checked

                Label2.Text = "Outil:"
                Label3.Text = "Fichier:"
                ComboBox1.Text = "Sélectionner un outil"
                ComboBox2.Text = "Sélectionner le fichier"
                Button1.Text = "Sortie"
                Button2.Text = "Fermer le fichier sélectionné"
                Button3.Text = "Charger le fichier"
                Button4.Text = "Annuler"
                MenüToolStripMenuItem.Text = "Fichier"
                DruckenToolStripMenuItem.Text = "Imprimer"
                ExportierenToolStripMenuItem.Text = "Exporter"
                UhrstellenToolStripMenuItem.Text = "Régler RTC"
                SoftwareaktualisierenToolStripMenuItem.Text = "Mettre à jour le logiciel"

                SpracheToolStripMenuItem.Text = "Langue"
                DeutschToolStripMenuItem.Text = "Allemand"
                EnglischToolStripMenuItem.Text = "Anglais"
                FrenchToolStripMenuItem.Text = "Français"
                ExitToolStripMenuItem.Text = "Sortie"

                EinstellungenToolStripMenuItem.Text = "Editer"
                PortWählenToolStripMenuItem.Text = "Sélectionner COM"
                InformationToolStripMenuItem.Text = "Info"
                LogBeschreibungEingebenToolStripMenuItem.Text = "Entrer la description de l'outil"
                DateibeschreibungEingebenToolStripMenuItem.Text = "Entrer la description du fichier"
                DateiAusDatenbankLöschenToolStripMenuItem.Text = "Supprimer le fichier de la base de données"
                AlleDateienSchließenToolStripMenuItem.Text = "Fermer tous les fichiers"
                KopfdatenÄndernToolStripMenuItem.Text = "Changer l'en-tête"
                AlleIncsvToolStripMenuItem.Text = "tous en .csv"
                AlleInxlsxToolStripMenuItem.Text = "tous en .xlsx"
                AlleInpdfToolStripMenuItem.Text = "tous en .pdf"
        End Select


        ' Label4 and the Cancel button start hidden; this method never shows them.
        Label4.Visible = False
        Button4.Visible = False

        ' GetPortNames returns strings, and the default string sort compares character by
        ' character, so for example "COM10" is listed before "COM2".
        Dim Ports As Array
        Ports = IO.Ports.SerialPort.GetPortNames()
        Array.Sort(Ports)

        For Each Port In Ports
            ' Each port becomes a drop-down item wired to OptionClick. With no ports the list is
            ' empty and the lookup below throws into the Catch.
            AddHandler CType(PortWählenToolStripMenuItem.DropDownItems.Add(Port), ToolStripItem).Click, AddressOf OptionClick
        Next

        ' Any failure here is swallowed, for example a saved port that is not listed now.
        ' No port is then checked and the rest of this block is skipped.
        Try
            ' The saved port is found by its name, so added or removed ports do not shift it.
            itemClicked = PortWählenToolStripMenuItem.DropDownItems.Cast(Of ToolStripItem)().First(Function(i) i.Text = My.Settings.Port)
            ' Ticking the matching item marks the saved port as the current one in the menu.
            itemClicked.CheckState = CheckState.Checked
            ' The serial port object takes the saved name only when a matching menu entry was
            ' found.
            mySerialPort.PortName = My.Settings.Port
        Catch ex As Exception

        End Try

        '   Setup the sqlite database

        Dim m_dbConnection As New SQLite.SQLiteConnection("Data Source=medlog.sqlite;Version=3")
        ' The path is relative, so the database file is looked up in the process's current working
        ' directory. If it is missing, opening the connection creates an empty file there.
        m_dbConnection.Open()
        Dim sql As String

        ' Create the tool table
        sql = "CREATE TABLE IF NOT EXISTS tools (`ID`	INTEGER NOT NULL PRIMARY KEY AUTOINCREMENT,
	`Tool`	TEXT NOT NULL,
	`Bezeichnung`	TEXT)"
        ' Every CREATE statement below uses IF NOT EXISTS, so it is harmless to run on each start.
        ' An existing table keeps its old columns even if the statement here lists different ones,
        ' because nothing alters tables that already exist.
        Dim updateSQLite As SQLite.SQLiteCommand
        updateSQLite = New SQLite.SQLiteCommand(sql, m_dbConnection)
        ' A failed CREATE is swallowed, and the following statements still run. A missing tools
        ' table would only surface in the SELECT at the end of this method, which has no Try.
        Try
            updateSQLite.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        ' Create the logs table
        sql = "CREATE TABLE IF NOT EXISTS logs (`ID`	INTEGER NOT NULL PRIMARY KEY AUTOINCREMENT,
	`Name`	TEXT NOT NULL,
	`TID`	INTEGER NOT NULL,
	`Bemerkung`	TEXT,
     `Geschlossen` Text)"
        Dim updateSQLite4 As SQLite.SQLiteCommand
        updateSQLite4 = New SQLite.SQLiteCommand(sql, m_dbConnection)
        ' The logs table links each file to a tool through TID. The tool-selection handler below
        ' looks files up by this column.
        Try
            updateSQLite4.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        ' Create the satz table
        sql = "CREATE TABLE IF NOT EXISTS satz (`Lfd.Nr.`	INTEGER NOT NULL,
	`Vorgangsnr.`	INTEGER NOT NULL,
	`Datum`	TEXT NOT NULL,
    `Uhrzeit`	TEXT NOT NULL,
	`Ergebnis`	TEXT NOT NULL,
	`Drehrichtung`	TEXT NOT NULL,
	`Drehmoment Ist`	INTEGER NOT NULL,
	`Drehmoment Soll`	INTEGER NOT NULL,
	`Einheit`	TEXT NOT NULL,
	`Drehwinkel Soll (°)`	INTEGER NOT NULL,
	`Drehwinkel Ist (°)`	INTEGER NOT NULL,
	`Enddrehmoment`	INTEGER NOT NULL,
	`U. Grenzwert`	INTEGER NOT NULL,
	`O. Grenzwert`	INTEGER NOT NULL,
	`Grenzwerteinheit`	TEXT NOT NULL,
 `+/- Toleranz (%)`	TEXT NOT NULL,
	`Benutzer`	TEXT NOT NULL,
	`Programm`	TEXT NOT NULL,
	`Ges. Drehwinkel (°)`	INTEGER NOT NULL,
	`Schraubzeit (s)`	TEXT NOT NULL,
	`Spannung (in Volt)`	TEXT NOT NULL,
    `Frequenz (in Hz)`	TEXT NOT NULL,
    `Motortemperatur (in °C)`	TEXT NOT NULL,
    `LID`	TEXT NOT NULL)"
        Dim updateSQLite5 As SQLite.SQLiteCommand
        updateSQLite5 = New SQLite.SQLiteCommand(sql, m_dbConnection)
        ' Several column names contain spaces, dots, parentheses, slashes or degree signs. Any
        ' query that names them must quote them as these CREATE statements do.
        Try
            updateSQLite5.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        ' Create the satzmad table
        sql = "CREATE TABLE IF NOT EXISTS satzmad (`Lfd.Nr.`	INTEGER NOT NULL,
	`Vorgangsnr.`	INTEGER NOT NULL,
	`Datum`	TEXT NOT NULL,
    `Uhrzeit`	TEXT NOT NULL,
	`Ergebnis`	TEXT NOT NULL,
	`Drehrichtung`	TEXT NOT NULL,
	`Drehmoment Ist`	INTEGER NOT NULL,
	`Drehmoment Soll`	INTEGER NOT NULL,
	`Einheit`	TEXT NOT NULL,
	`Drehwinkel Soll (°)`	INTEGER NOT NULL,
	`Drehwinkel Ist (°)`	INTEGER NOT NULL,
	`Enddrehmoment`	INTEGER NOT NULL,
	`U. Grenzwert`	INTEGER NOT NULL,
	`O. Grenzwert`	INTEGER NOT NULL,
	`Grenzwerteinheit`	TEXT NOT NULL,
 `+/- Toleranz (%)`	TEXT NOT NULL,
	`Benutzer`	TEXT NOT NULL,
	`Programm`	TEXT NOT NULL,
	`Ges. Drehwinkel (°)`	INTEGER NOT NULL,
	`Schraubzeit (s)`	TEXT NOT NULL,
	`Spannung (in Volt)`	TEXT NOT NULL,
    `Akkutemperatur (in °C)`	TEXT NOT NULL,
    `Motortemperatur (in °C)`	TEXT NOT NULL,
    `ICtemperatur (in °C)`	TEXT NOT NULL,
    `Breite (GPS)`	TEXT NOT NULL,
    `Länge (GPS)`	TEXT NOT NULL,
    `LID`	TEXT NOT NULL)"
        Dim updateSQLite6 As SQLite.SQLiteCommand
        updateSQLite6 = New SQLite.SQLiteCommand(sql, m_dbConnection)
        ' This table shares its leading columns with satz and adds extra temperature and GPS
        ' columns.
        Try
            updateSQLite6.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        ' Create the satzhem table
        sql = "CREATE TABLE IF NOT EXISTS satzhem (`Lfd.Nr.`	INTEGER NOT NULL,
	`Vorgangsnr.`	INTEGER NOT NULL,
	`Datum`	TEXT NOT NULL,
    `Uhrzeit`	TEXT NOT NULL,
    `Typ`	TEXT NOT NULL,
    `Seriennummer`	TEXT NOT NULL,	
    `Ergebnis`	TEXT NOT NULL,
	`Drehmoment Ist`	INTEGER NOT NULL,
	`Drehmoment Soll`	INTEGER NOT NULL,
	`Einheit`	TEXT NOT NULL,
	`Hübe`	INTEGER NOT NULL,
 `LID`	TEXT NOT NULL)"
        Dim updateSQLite7 As SQLite.SQLiteCommand
        updateSQLite7 = New SQLite.SQLiteCommand(sql, m_dbConnection)
        Try
            updateSQLite7.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        ' Create the satzmsd table
        sql = "CREATE TABLE IF NOT EXISTS satzmsd (`Lfd.Nr.`	INTEGER NOT NULL,
	`Vorgangsnr.`	INTEGER NOT NULL,
	`Datum`	TEXT NOT NULL,
    `Uhrzeit`	TEXT NOT NULL,
	`Ergebnis`	TEXT NOT NULL,
	`Drehrichtung`	TEXT NOT NULL,
	`Gangzahl Soll`	TEXT NOT NULL,
	`Gangzahl Ist`	INTEGER NOT NULL,
	`Durchschnittsdrehmoment`	INTEGER NOT NULL,
	`Losbrechmoment`	INTEGER NOT NULL,
    `Einheit`	TEXT NOT NULL,	
    `U. Grenzwert`	INTEGER NOT NULL,
	`O. Grenzwert`	INTEGER NOT NULL,
	`Grenzwerteinheit`	TEXT NOT NULL,
	`Benutzer`	TEXT NOT NULL,
    `Schieber`	TEXT NOT NULL,
	`Schraubzeit (s)`	TEXT NOT NULL,
	`Spannung (in Volt)`	TEXT NOT NULL,
    `Akkutemperatur (in °C)`	TEXT NOT NULL,
    `Motortemperatur (in °C)`	TEXT NOT NULL,
    `ICtemperatur (in °C)`	TEXT NOT NULL,
    `Breite (GPS)`	TEXT NOT NULL,
    `Länge (GPS)`	TEXT NOT NULL,
    `LID`	TEXT NOT NULL)"
        Dim updateSQLite8 As SQLite.SQLiteCommand
        updateSQLite8 = New SQLite.SQLiteCommand(sql, m_dbConnection)
        Try
            ' This table has its own layout, with gear counts and a breakaway torque column, but
            ' it still ends in the LID column like the other data tables.
            updateSQLite8.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        ' Create the satzstahlwille table
        sql = "CREATE TABLE IF NOT EXISTS satzstahlwille (`Lfd.Nr.`	INTEGER NOT NULL,
	`Datum`	TEXT NOT NULL,
    `Uhrzeit`	TEXT NOT NULL,
    `Drehmoment Soll`	TEXT NOT NULL,	
    `Drehmoment Ist`	TEXT NOT NULL,
    `+ Toleranz Drehmoment`TEXT NOT NULL,
    `- Toleranz Drehmoment`TEXT NOT NULL,  
    `Drehwinkel Soll (°)`	TEXT NOT NULL,	
    `Drehwinkel Ist (°)`	TEXT NOT NULL,
    `+ Toleranz Drehwinkel (°)`TEXT NOT NULL,
    `- Toleranz Drehwinkel (°)`TEXT NOT NULL, 
    `Ergebnis`	TEXT NOT NULL,
	`Einheit`	TEXT NOT NULL,
    `Modus`	TEXT NOT NULL,
    `Methode`	TEXT NOT NULL,
    `LID`	TEXT NOT NULL)"
        Dim updateSQLite9 As SQLite.SQLiteCommand
        updateSQLite9 = New SQLite.SQLiteCommand(sql, m_dbConnection)
        Try
            ' This table has no Vorgangsnr. column. Its target and actual values and its
            ' tolerances are all stored as TEXT rather than INTEGER.
            updateSQLite9.ExecuteNonQuery()
        Catch ex As Exception
        End Try


        ' Tools are listed in the order they were inserted, and ComboBox1 is emptied first so each
        ' row appears once.
        sql = "Select * FROM tools order by ID"
        Dim command As New SQLite.SQLiteCommand(sql, m_dbConnection)
        Dim reader As SQLite.SQLiteDataReader = command.ExecuteReader()
        ComboBox1.Items.Clear()
        While reader.Read()
            ComboBox1.Items.Add(reader.Item("tool"))
        End While
        reader.Close()
        ' The connection is closed here, and every later handler opens its own.
        m_dbConnection.Close()

    End Sub

    Private Shared Sub DataReceivedHandler(ByVal sender As Object, ByVal e As IO.Ports.SerialDataReceivedEventArgs)

        ' ReadLine blocks until the port's newline sequence arrives. The handler is Shared and
        ' only writes to the console, so it touches no form controls from the serial port's event
        ' thread.
        Dim indata As String = CType(sender, IO.Ports.SerialPort).ReadLine()

        Console.WriteLine(indata)

    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged

        RichTextBox1.Visible = False
        RichTextBox1.Clear() 'Just to make sure the old text is gone
        RichTextBox1.Text = ""
        RichTextBox1.Visible = True

        ' While BackgroundWorker1 runs, picking a tool only clears the description. The grid and
        ' the file list keep the previous tool's data.
        If (BackgroundWorker1.IsBusy = False) Then

            ' Under Mono an emptied grid that was scrolled right fails to paint; moving to the first
            ' cell first scrolls it back.
            If TransparentDataGridView1.Rows.Count > 0 Then TransparentDataGridView1.CurrentCell = TransparentDataGridView1(0, 0)
            TransparentDataGridView1.DataSource = Nothing
            TransparentDataGridView1.Refresh()

            ' The old file selection belongs to the previous tool, so it is cleared before the new
            ' file list is read.
            ComboBox2.Text = ""
            ComboBox2.Items.Clear()

            Dim m_dbConnection As New SQLite.SQLiteConnection("Data Source=medlog.sqlite;Version=3")
            m_dbConnection.Open()
            Dim sql As String
            sql = "Select * FROM tools WHERE Tool= @tool"

            Dim command As New SQLite.SQLiteCommand(sql, m_dbConnection)
            command.Parameters.AddWithValue("@tool", ComboBox1.Text)
            Dim reader As SQLite.SQLiteDataReader = command.ExecuteReader()
            Dim toolId As String = Nothing
            ' Tool names are not unique in the schema, so when several rows match, the last ID
            ' read wins. When none match, toolId stays Nothing and the queries below bind NULL, which
            ' matches no row. Both the description and the file list then stay empty.
            While reader.Read
                toolId = reader.Item("ID")
            End While
            reader.Close()

            ' The description is read by ID rather than by name. With duplicate names it therefore
            ' comes from the same row that supplied toolId.
            sql = "SELECT * FROM tools WHERE ID = @id"
            Dim Command1 As New SQLite.SQLiteCommand(sql, m_dbConnection)
            Command1.Parameters.AddWithValue("@id", toolId)
            Dim reader1 As SQLite.SQLiteDataReader = Command1.ExecuteReader()

            RichTextBox1.Clear()
            While reader1.Read
                ' A NULL Bezeichnung comes back as DBNull and cannot be appended as text. The
                ' exception is swallowed, so the box stays empty for that row.
                Try
                    RichTextBox1.AppendText(reader1.Item("Bezeichnung"))
                Catch ex As Exception

                End Try
            End While
            reader1.Close()

            ' SQLite table names are not case-sensitive, so "Logs" here refers to the logs table
            ' created in Form1_Load.
            sql = "SELECT * FROM Logs WHERE TID= @tid"
            Dim Command2 As New SQLite.SQLiteCommand(sql, m_dbConnection)
            Command2.Parameters.AddWithValue("@tid", toolId)
            Dim reader2 As SQLite.SQLiteDataReader = Command2.ExecuteReader()
            ComboBox2.Items.Clear()
            While reader2.Read

                ' Only the Name column is listed, in the order the rows come back. Two files of
                ' the same tool with the same name appear as separate entries.
                ComboBox2.Items.Add(reader2.Item("Name"))
            End While
            reader2.Close()

            ' All three readers are closed before the connection, so it can close with no reader
            ' still open.
            m_dbConnection.Close()

        End If

    End Sub

End Class
