''' <summary>
''' The tool stand-in (stubs/Tool) on a pseudo-terminal at /dev/ttyUSB9, with its memory in a
''' folder of its own: the serial number and the logs given, each a settings line and records.
''' </summary>
Friend NotInheritable Class ToolStandIn
    Implements IDisposable

    Friend Const Port As String = "/dev/ttyUSB9"
    Friend ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "tool-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly process As Process

    Friend Sub New(serial As String, ParamArray logs As Tuple(Of String, String())())
        Directory.CreateDirectory(Path.Combine(Folder, "logs"))
        File.WriteAllText(Path.Combine(Folder, "serial"), serial)
        For Each entry In logs
            WriteLog(entry.Item1, entry.Item2)
        Next
        process = Process.Start(New ProcessStartInfo("bash", String.Join(" ", Script, Port, Folder)) With {.UseShellExecute = False})
        Ui.WaitFor(Function() File.Exists(Port))
    End Sub

    Friend Shared ReadOnly Property Root As String
        Get
            Dim folder = Path.GetDirectoryName(GetType(ToolStandIn).Assembly.Location)
            While Not Directory.Exists(Path.Combine(folder, "stubs"))
                folder = Path.GetDirectoryName(folder)
            End While
            Return folder
        End Get
    End Property

    Private Shared ReadOnly Property Script As String
        Get
            Return Path.Combine(Root, "stubs", "tool.sh")
        End Get
    End Property

    Friend Shared Function Log(name As String, ParamArray lines() As String) As Tuple(Of String, String())
        Return Tuple.Create(name, lines)
    End Function

    ''' <summary>
    ''' Writes a log into the tool's memory: its settings line, then its records.
    ''' </summary>
    Friend Sub WriteLog(name As String, lines As String())
        File.WriteAllLines(Path.Combine(Folder, "logs", name), lines)
    End Sub

    Friend Function LogNames() As String()
        Return Directory.GetFiles(Path.Combine(Folder, "logs")).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n).ToArray()
    End Function

    Friend Function Memory(name As String) As String
        Return Path.Combine(Folder, name)
    End Function

    ''' <summary>
    ''' Record number n of a tool of the family given by its first letter, as the tool sends it:
    ''' the fields that the download splits at "/" and "," and stores.
    ''' </summary>
    Friend Shared Function Record(family As Char, n As Integer, Optional latitude As String = "48.137154") As String
        Dim time As String = "15.12.2026," & TimeSpan.FromSeconds(36000 + n).ToString("hh\:mm\:ss")
        Select Case family
            Case "M"c, "V"c
                Return String.Join(",", n, n, time, "i.O.", "R", 100 + n, 100, "Nm", 30, 31, 100, 90, 110, "°", "Max", "Prüf.", 31, "1.2", 145, 50, 30, 31, 50)
            Case "A"c, "B"c
                Return String.Join(",", n, n, time, "i.O.", "R", 100 + n, 100, "Nm", 30, 31, 100, 90, 110, "°", "Max", "Prüf.", 31, "1.2", 145, 50, 30, 31, 50, latitude, "11.576124")
            Case "S"c
                Return String.Join(",", n, n, time, "i.O.", "L", 12, 0, "Nm", 10, 10 + n, 15, 5, 20, "Nm", "Max", 0, 0, "1.1", 145, 30, 31, 32, 0, latitude, "11.576124", "S1")
            Case "H"c
                Return String.Join(",", n, n, time, "HX", "SN" & n, "i.O.", 200, 200 + n, "Nm", 3)
            Case Else
                Dim seconds = CLng((New Date(2026, 12, 15, 10, 0, n, DateTimeKind.Utc) - New Date(1970, 1, 1)).TotalSeconds)
                Return String.Join(",", n, 25000 + n, 25000, 1500, -1500, 900, 905, 50, -50, 0, seconds, "OK", "Drehmoment", "Standard", "Nm")
        End Select
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Process.Start("kill", "-TERM " & process.Id).WaitForExit()
        process.WaitForExit(5000)
    End Sub

End Class
