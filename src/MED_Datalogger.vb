' Lets the user pick a serial port from a menu, saves that choice to the application settings, and
' keeps two picture boxes positioned against the form's right edge when it is resized. OptionClick
' relies on itemClicked already holding the previously chosen menu item.
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class MED_Datalogger
    Inherits System.Windows.Forms.Form

    Dim itemClicked As ToolStripMenuItem
    Dim mySerialPort As New IO.Ports.SerialPort
    Dim currentID As Integer
    Dim vorhandeneSatze As Integer
    Public toolFamily As String
    Public serialNumber As String
    Dim printDialog As New PrintDialog
    Dim arrColumnLefts As New ArrayList
    Dim arrColumnWidths As New ArrayList
    Dim iCellHeight As Integer
    Dim iCount As Integer
    Dim iTotalWidth As Integer
    Dim bFirstPage As Boolean
    Dim bNewPage As Boolean
    Dim strFormat As New StringFormat
    Dim iRow As Integer = 0
    Dim iTmpWidth As Integer = 0
    Dim iHeaderHeight As Integer = 0
    Dim iPage As Integer = 1
    Dim gefragt As Integer
    Dim path As String
    Dim stopclick As Boolean = False
    Dim tryNextID As Integer
    Public all As Integer = 0
    Dim openFileDialog1 As New OpenFileDialog
    Dim firmwarePath As String
    Dim updateBlocks As Integer

    Private components As System.ComponentModel.IContainer

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub OptionClick(sender As Object, e As EventArgs)
        ' The port is closed first because SerialPort rejects a PortName change while it is open.
        mySerialPort.Close()

        ' Pick it
        Me.itemClicked.CheckState = CheckState.Unchecked
        ' Unchecking the old item before switching keeps exactly one port entry checked.
        Me.itemClicked = CType(sender, ToolStripMenuItem)
        Me.mySerialPort.PortName = Me.itemClicked.Text
        ' Remember selection
        Me.itemClicked.CheckState = CheckState.Checked

        ' IndexOf gives -1 if the item is not in this dropdown.
        My.Settings.Com = Me.PortWählenToolStripMenuItem.DropDownItems.IndexOf(itemClicked)
        My.Settings.Port = itemClicked.Text
        My.Settings.Save()

    End Sub

    Private Sub Form1_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Offsets from the form width pin both boxes to the right, e.g. width 1300 gives Left 975
        ' and 865.
        PictureBox1.Left = Me.Width - 325
        PictureBox2.Left = Me.Width - 435
        If Size.Width < 1250 Then
            PictureBox2.Visible = False
        Else
            PictureBox2.Visible = True
        End If
        ' At width 1200 only PictureBox1 shows; below 1150 neither does.
        If Size.Width < 1150 Then
            PictureBox1.Visible = False
            Return
        End If
        PictureBox1.Visible = True
    End Sub

End Class
