Imports System.Data.SQLite
Imports System.Reflection
Imports System.Threading

''' <summary>
''' Runs the main window in a fresh working folder on a thread with a message loop, as the program
''' runs it, and answers the dialogs it opens the way a user would.
''' </summary>
Friend NotInheritable Class Ui
    Implements IDisposable

    Private Shared ReadOnly UiThread As Control = StartUiThread()
    Private Shared ReadOnly Answered As New HashSet(Of Form)

    Friend ReadOnly Folder As String
    Friend Form As MED_Datalogger

    Friend Shared ReadOnly Property Settings As WindowsApplication1.My.MySettings
        Get
            Return WindowsApplication1.My.MySettings.Default
        End Get
    End Property

    ''' <summary>
    ''' The window's serial port.
    ''' </summary>
    Friend ReadOnly Property Port As IO.Ports.SerialPort
        Get
            Return CType(GetType(MED_Datalogger).GetField("mySerialPort", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form), IO.Ports.SerialPort)
        End Get
    End Property

    Private Shared Function StartUiThread() As Control
        Dim marshal As Control = Nothing
        Dim ready As New ManualResetEvent(False)
        Dim thread As New Thread(Sub()
                                     marshal = New Control()
                                     marshal.CreateControl()
                                     Dim handle = marshal.Handle
                                     ready.Set()
                                     Application.Run()
                                 End Sub)
        thread.SetApartmentState(ApartmentState.STA)
        thread.IsBackground = True
        thread.Start()
        ready.WaitOne()
        Return marshal
    End Function

    ''' <summary>
    ''' Starts the program's main window in a new working folder with the settings at their
    ''' defaults, but for the language and the port given.
    ''' </summary>
    Friend Sub New(Optional language As Integer = 0, Optional port As String = "")
        Folder = Path.Combine(Path.GetTempPath(), "medlog-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Directory.SetCurrentDirectory(Folder)
        ' Mono's Reset saves every setting blank unless the settings have been read once.
        Settings.Sprache.ToString()
        Settings.Reset()
        Settings.Sprache = language
        Settings.Port = port
        Settings.Save()
        Start()
    End Sub

    Private Sub Start()
        Form = Run(Function() New MED_Datalogger())
        Run(Sub() Form.Show())
    End Sub

    ''' <summary>
    ''' Closes the main window and starts it again in the same folder, as a restart does: the
    ''' settings are saved as the program saves them on exit, and read again.
    ''' </summary>
    Friend Sub Restart()
        Dispose()
        If WindowsApplication1.My.MyProject.Application.SaveMySettingsOnExit Then Settings.Save()
        Settings.Reload()
        Start()
    End Sub

    Friend Sub Dispose() Implements IDisposable.Dispose
        Try
            WaitIdle()
        Catch ex As Exception
            Console.WriteLine("The window was closed while a transfer ran.")
        End Try
        Run(Sub()
                Port.Close()
                Form.Dispose()
            End Sub)
    End Sub

    Friend Shared Sub Run(action As Action)
        Finish(Begin(action))
    End Sub

    Friend Shared Function Run(Of T)(action As Func(Of T)) As T
        Dim result As T
        Run(Sub() result = action())
        Return result
    End Function

    ''' <summary>
    ''' Starts an action on the window's thread without waiting, for handlers that open dialogs.
    ''' </summary>
    Friend Shared Function Begin(action As Action) As IAsyncResult
        Return UiThread.BeginInvoke(action)
    End Function

    Friend Shared Sub Finish(result As IAsyncResult)
        Assert.True(Nudge(UiThread, Function() result.IsCompleted), "the handler did not end")
        UiThread.EndInvoke(result)
    End Sub

    ''' <summary>
    ''' Waits for a condition on a control's thread. Under Mono a thread in a modal loop can miss
    ''' the wake-up for a message posted to it while another thread waits in a loop too, so an
    ''' empty message is posted again and again until the condition holds.
    ''' </summary>
    Private Shared Function Nudge(control As Control, condition As Func(Of Boolean)) As Boolean
        Dim until As Date = Date.Now.AddSeconds(60)
        While Not condition()
            If Date.Now > until Then Return False
            Try
                control.BeginInvoke(New Action(Sub()
                                               End Sub))
            Catch ex As InvalidOperationException
            End Try
            Thread.Sleep(50)
        End While
        Return True
    End Function

    ''' <summary>
    ''' Runs an action on a dialog's thread and waits until the dialog has closed.
    ''' </summary>
    Private Shared Sub Act(form As Form, action As Action)
        form.BeginInvoke(action)
        Assert.True(Nudge(form, Function() Not OpenForms().Contains(form) OrElse Not (form.Visible OrElse form.Modal)), "the dialog did not close")
        Answered.Remove(form)
    End Sub

    ''' <summary>
    ''' Waits for the next dialog, a form of the program such as Form2 or ChangeHeader, and fills
    ''' and closes it on its thread.
    ''' </summary>
    Friend Shared Sub Answer(Of T As Form)(action As Action(Of T))
        Dim form = CType(Dialog(), T)
        Act(form, Sub() action(form))
    End Sub

    ''' <summary>
    ''' Waits until neither the download nor the firmware update runs.
    ''' </summary>
    Friend Sub WaitIdle(Optional seconds As Integer = 60)
        WaitFor(Function() Not Form.BackgroundWorker1.IsBusy AndAlso Not Form.BackgroundWorker2.IsBusy, seconds)
    End Sub

    Friend Shared Sub WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 30)
        Dim until As Date = Date.Now.AddSeconds(seconds)
        While Not condition()
            Assert.True(Date.Now < until, "timed out")
            Thread.Sleep(50)
        End While
    End Sub

    ''' <summary>
    ''' The next dialog the program opens (a message box, an input box, a file, folder or print
    ''' dialog, Form2 or ChangeHeader), on whichever thread it runs.
    ''' </summary>
    Friend Shared Function Dialog() As Form
        Dim found As Form = Nothing
        WaitFor(Function()
                    found = OpenForms().FirstOrDefault(Function(f) TypeOf f IsNot MED_Datalogger AndAlso f.Visible AndAlso f.IsHandleCreated AndAlso Not Answered.Contains(f))
                    Return found IsNot Nothing
                End Function)
        Answered.Add(found)
        Return found
    End Function

    ''' <summary>
    ''' Waits for the next dialog, checks that it shows the text given, and presses its button.
    ''' </summary>
    Friend Shared Function Press(button As String, Optional shows As String = Nothing) As Form
        Dim form = Dialog()
        If shows IsNot Nothing Then Assert.Contains(shows, Texts(form))
        Press(form, button)
        Return form
    End Function

    Friend Shared Sub Press(form As Form, button As String)
        Act(form, Sub() Controls(form).OfType(Of Button)().First(Function(b) b.Text = button).PerformClick())
    End Sub

    ''' <summary>
    ''' Types into the dialog's text box (an input box, or the file name of a file dialog) and
    ''' presses its button.
    ''' </summary>
    Friend Shared Sub Type(text As String, button As String)
        Dim form = Dialog()
        Act(form, Sub()
                             Dim box As Control = Controls(form).FirstOrDefault(Function(c) TypeOf c Is TextBox)
                             If box Is Nothing Then box = Controls(form).Where(Function(c) c.GetType() Is GetType(ComboBox)).OrderBy(Function(c) c.Top).First()
                             box.Text = text
                             Controls(form).OfType(Of Button)().First(Function(b) b.Text = button).PerformClick()
                         End Sub)
    End Sub

    ''' <summary>
    ''' Chooses a folder in the folder dialog and confirms it.
    ''' </summary>
    Friend Shared Sub ChooseFolder(folder As String)
        Dim form = Dialog()
        Act(form, Sub()
                             Dim tree = Controls(form).OfType(Of TreeView)().First()
                             Dim owner = CType(tree.GetType().GetField("parentDialog", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(tree), FolderBrowserDialog)
                             owner.SelectedPath = folder
                             Controls(form).OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick()
                         End Sub)
    End Sub

    ''' <summary>
    ''' The program's open windows, read from the test's thread while the program may change them.
    ''' </summary>
    Private Shared Function OpenForms() As Form()
        Do
            Try
                Return Application.OpenForms.Cast(Of Form)().ToArray()
            Catch ex As InvalidOperationException
            End Try
        Loop
    End Function

    ''' <summary>
    ''' The captions a dialog shows; Mono's message box draws its text itself and keeps it in a
    ''' field of its own.
    ''' </summary>
    Friend Shared Function Texts(form As Form) As String
        Dim message = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return form.Text & vbLf & message?.GetValue(form) & vbLf & String.Join(vbLf, Controls(form).Select(Function(c) c.Text))
    End Function

    Private Shared Function Controls(parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Controls(c)))
    End Function

    ''' <summary>
    ''' Rows of a query on the working folder's medlog.sqlite.
    ''' </summary>
    Friend Function Query(sql As String, ParamArray values() As Object) As DataTable
        Using connection As New SQLiteConnection("Data Source=" & Path.Combine(Folder, "medlog.sqlite"))
            connection.Open()
            Dim command As New SQLiteCommand(sql, connection)
            For i As Integer = 0 To values.Length - 1
                command.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Dim table As New DataTable()
            table.Load(command.ExecuteReader())
            Return table
        End Using
    End Function

    ''' <summary>
    ''' Stores a tool with one log and its records in the table of the tool's family; each record
    ''' gives the table's columns in order, but for the log's ID, which is added last.
    ''' </summary>
    Friend Sub Store(tool As String, log As String, remark As String, table As String, ParamArray records As String()())
        If Query("SELECT ID FROM tools WHERE Tool = @p0", tool).Rows.Count = 0 Then Query("INSERT INTO tools (Tool, Bezeichnung) VALUES (@p0, @p1)", tool, "Beschreibung " & tool)
        Dim toolId = Query("SELECT ID FROM tools WHERE Tool = @p0", tool).Rows(0)(0)
        Query("INSERT INTO logs (Name, TID, Bemerkung) VALUES (@p0, @p1, @p2)", log, toolId, remark)
        Dim logId = Query("SELECT MAX(ID) FROM logs").Rows(0)(0)
        For Each record In records
            Dim values As Object() = record.Cast(Of Object)().Concat({logId}).ToArray()
            Query("INSERT INTO " & table & " VALUES (" & String.Join(", ", values.Select(Function(v, i) "@p" & i)) & ")", values)
        Next
    End Sub

    ''' <summary>
    ''' Picks a tool and then one of its logs in the two boxes, as a user does.
    ''' </summary>
    Friend Sub Pick(tool As String, Optional log As String = Nothing)
        Run(Sub() Form.ComboBox1.SelectedIndex = Form.ComboBox1.Items.IndexOf(tool))
        If log IsNot Nothing Then Run(Sub() Form.ComboBox2.SelectedIndex = Form.ComboBox2.Items.IndexOf(log))
    End Sub

End Class

''' <summary>
''' Runs the program as on a PC in the time zone and with the regional settings given, until it is
''' disposed. The culture is the test thread's, which the handlers it starts on the window's thread
''' take on.
''' </summary>
Friend NotInheritable Class Region
    Implements IDisposable

    Private ReadOnly savedZone As String = Environment.GetEnvironmentVariable("TZ")
    Private ReadOnly savedCulture As Globalization.CultureInfo = Thread.CurrentThread.CurrentCulture

    Friend Sub New(Optional zone As String = Nothing, Optional culture As String = Nothing)
        If zone IsNot Nothing Then SetZone(zone)
        If culture IsNot Nothing Then Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(culture)
    End Sub

    Private Shared Sub SetZone(name As String)
        Environment.SetEnvironmentVariable("TZ", name)
        TimeZoneInfo.ClearCachedData()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SetZone(savedZone)
        Thread.CurrentThread.CurrentCulture = savedCulture
    End Sub

End Class
