' Stand-in for the torque tool's data logger (a device, not rebuilt here). socat puts it on a
' pseudo-terminal, for example /dev/ttyUSB0, and starts it each time the program opens the port;
' it answers on standard output what it reads on standard input.
'
' Its memory is the folder named on the command line:
'   serial       the tool's serial number or name; a first letter A, B, H, M, S or V selects the
'                text dialogue with "Ok" replies, any other the GNJ/GJD/RTC/DJD protocol
'   logs/<name>  one file a log: first line the log's settings line, then one record a line,
'                oldest first (the second protocol has one log, STANDARD.LOG)
'   clock        written by Set Time and RTC: the time the tool was set to, yyyy-MM-dd HH:mm:ss
'   firmware.bin written by Update: the image received
'   busy         optional: commands, one a line, that the tool answers once with an empty line,
'                as a tool that is not ready yet does
Imports System.IO
Imports System.Text

Module Tool

    Private ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)
    Private input As Stream
    Private output As Stream
    Private folder As String
    Private serial As String

    Function Main(args As String()) As Integer
        folder = args(0)
        serial = File.ReadAllText(Path.Combine(folder, "serial")).Trim()
        Directory.CreateDirectory(LogFolder)
        input = Console.OpenStandardInput()
        output = Console.OpenStandardOutput()
        If "ABHMSV".Contains(serial(0)) Then
            Send("Ok")
            TextDialogue()
        Else
            ShortProtocol()
        End If
        Return 0
    End Function

    Private ReadOnly Property LogFolder As String
        Get
            Return Path.Combine(folder, "logs")
        End Get
    End Property

    ''' <summary>
    ''' The dialogue of the A, B, H, M, S and V tools: each command, and each value it asks for,
    ''' is acknowledged with "Ok".
    ''' </summary>
    Private Sub TextDialogue()
        Dim command As String = ReceiveLine()
        While command IsNot Nothing
            Select Case command
                Case "Serial"
                    Send(If(NotReady(command), "", serial))
                Case "Log"
                    Send(If(NotReady(command), "", String.Concat(LogNames().Select(Function(name) name & ","))))
                Case "giveID"
                    Send(Records(ReceiveLine()).Count.ToString())
                Case "giveSet"
                    Send("Ok")
                    Dim name As String = ReceiveLine()
                    Send("Ok")
                    Send(File.ReadLines(LogFile(name)).First())
                Case "giveSatz"
                    Send("Ok")
                    Dim name As String = ReceiveLine()
                    Send("Ok")
                    Dim number As Integer = Integer.Parse(ReceiveLine())
                    Send("Ok")
                    Send(Records(name)(number - 1))
                Case "Set Time"
                    Send("Ok")
                    Dim fields = ReceiveLine().TrimEnd(";"c).Split(","c).Select(AddressOf Integer.Parse).ToArray()
                    SetClock(New DateTime(fields(2), fields(1), fields(0), fields(3), fields(4), fields(5)))
                    Send("Ok")
                Case "Delete"
                    Send("Ok")
                    File.Delete(LogFile(ReceiveLine()))
                    Send("Ok")
                Case "Update"
                    Send("Ok")
                    ReceiveFirmware()
                Case "Exit"
                    ' Out of transfer mode; the tool announces itself again.
                    Send("Ok")
            End Select
            command = ReceiveLine()
        End While
    End Sub

    Private Sub ReceiveFirmware()
        Dim length As Integer = Integer.Parse(ReceiveLine())
        Send("Ok")
        Dim image As New MemoryStream()
        While image.Length < length
            Dim block(CInt(Math.Min(512, length - image.Length)) - 1) As Byte
            For i As Integer = 0 To block.Length - 1
                block(i) = ReceiveByte()
            Next
            image.Write(block, 0, block.Length)
            ReceiveLine()
            Send("Ok")
        End While
        Dim ending(5) As Byte
        For i As Integer = 0 To ending.Length - 1
            ending(i) = ReceiveByte()
        Next
        If Latin1.GetString(ending) = "Fertig" Then File.WriteAllBytes(Path.Combine(folder, "firmware.bin"), image.ToArray())
    End Sub

    ''' <summary>
    ''' The protocol of the other tools: GNJ (number of records), GJD,NNN (record NNN counted
    ''' back from the newest), RTC,seconds since 1970 and DJD (delete all records), each with the
    ''' tool's name in front when the program sends it; the answer then carries it too.
    ''' </summary>
    Private Sub ShortProtocol()
        Dim line As String = ReceiveLine()
        While line IsNot Nothing
            Dim prefix As String = ""
            If line.StartsWith(serial) Then
                prefix = serial
                line = line.Substring(serial.Length)
            End If
            Dim parts = line.Split(","c)
            Dim log As List(Of String) = Records("STANDARD.LOG")
            Select Case parts(0)
                Case "GNJ"
                    Send(prefix & log.Count)
                Case "GJD"
                    Send(prefix & log(log.Count - Integer.Parse(parts(1))))
                Case "RTC"
                    ' The seconds have a decimal point; a decimal comma makes a third field.
                    If parts.Length = 2 Then
                        Dim seconds As Long = Long.Parse(parts(1).Split("."c)(0))
                        SetClock(DateTimeOffset.FromUnixTimeSeconds(seconds).LocalDateTime)
                        Send(prefix & "RTC OK")
                    Else
                        Send(prefix & "RTC ERR")
                    End If
                Case "DJD"
                    Dim settings As String = File.ReadLines(LogFile("STANDARD.LOG")).First()
                    File.WriteAllText(LogFile("STANDARD.LOG"), settings & vbLf)
                    Send(prefix & "DJD OK")
            End Select
            line = ReceiveLine()
        End While
    End Sub

    ''' <summary>
    ''' True once for each command that the file busy names, which is then taken from it.
    ''' </summary>
    Private Function NotReady(command As String) As Boolean
        Dim busy As String = Path.Combine(folder, "busy")
        If Not File.Exists(busy) Then Return False
        Dim commands As List(Of String) = File.ReadAllLines(busy).ToList()
        If Not commands.Remove(command) Then Return False
        File.WriteAllLines(busy, commands)
        Return True
    End Function

    Private Function LogNames() As IEnumerable(Of String)
        Return Directory.GetFiles(LogFolder).Select(AddressOf Path.GetFileName).OrderBy(Function(name) name, StringComparer.Ordinal)
    End Function

    Private Function LogFile(name As String) As String
        Return Path.Combine(LogFolder, name)
    End Function

    Private Function Records(name As String) As List(Of String)
        Return File.ReadLines(LogFile(name)).Skip(1).Where(Function(line) line <> "").ToList()
    End Function

    Private Sub SetClock(time As DateTime)
        File.WriteAllText(Path.Combine(folder, "clock"), time.ToString("yyyy-MM-dd HH:mm:ss"))
    End Sub

    Private Function ReceiveByte() As Byte
        Dim value As Integer = input.ReadByte()
        If value < 0 Then Throw New EndOfStreamException()
        Return CByte(value)
    End Function

    ''' <summary>
    ''' The next line without its line end, or Nothing once the port is closed.
    ''' </summary>
    Private Function ReceiveLine() As String
        Dim line As New List(Of Byte)
        Dim value As Integer = input.ReadByte()
        If value < 0 Then Return Nothing
        While value >= 0 AndAlso value <> 10
            If value <> 13 Then line.Add(CByte(value))
            value = input.ReadByte()
        End While
        Return Latin1.GetString(line.ToArray())
    End Function

    Private Sub Send(line As String)
        Dim bytes = Latin1.GetBytes(line & vbLf)
        output.Write(bytes, 0, bytes.Length)
        output.Flush()
    End Sub

End Module
