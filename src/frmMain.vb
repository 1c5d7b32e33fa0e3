Imports System.Text
Imports System.Threading
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.IO.Ports

''' <summary>
''' Drives a serial console session with a board's boot monitor while serving the requested image
''' files over TFTP from the local image folder. The serial side is a string state machine kept in
''' sState: a timer sends Ctrl-C until the prompt appears, then GoNext writes one command per step
''' and moves on when the expected reply line arrives. Each TFTP read request gets its own worker
''' slot, and the socket, open stream and file length for it sit at the same index in Sck, fStrm and
''' fLen.
''' </summary>
Public Class frmMain
    'TFTP protocol packet types
    Const OP_RRQ = 1       'a.k.a. opcode = 1
    ''' <summary>
    ''' Opcodes are the first two bytes of every TFTP packet, high byte first; both DataArrival
    ''' handlers compare dat(0) * 256 + dat(1) against these values.
    ''' </summary>
    Const OP_WRQ = 2       'a.k.a. opcode = 2
    Const OP_DATA = 3      'a.k.a. opcode = 3
    Const OP_ACK = 4       'a.k.a. opcode = 4
    Const OP_ERR = 5       'a.k.a. opcode = 5

    'TFTP protocol error types
    Const ER_NOT_DEFINED = 0       'a.k.a. errcode = 0
    ''' <summary>
    ''' ER_FILE_NOT_FOUND is the only error code sent here, from Listener_DataArrival, when a
    ''' requested name resolves outside the image folder or names a missing or empty file.
    ''' </summary>
    Const ER_FILE_NOT_FOUND = 1    'a.k.a. errcode = 1
    Const ER_ACCESS_VIOLATION = 2  'a.k.a. Errcode = 2
    Const ER_DISK_FULL = 3         'a.k.a. errcode = 3
    Const ER_ILLEGAL_OP = 4        'a.k.a. errcode = 4
    Const ER_UNKNOWN_TID = 5       'a.k.a. errcode = 5
    Const ER_FILE_EXISTS = 6       'a.k.a. errcode = 6
    Const ER_NO_SUCH_USER = 7      'a.k.a. errcode = 7

    ''' <summary>
    ''' Read requests arrive on this port. Each transfer then continues from a worker socket bound
    ''' to port 0 on localIp, so its DATA packets come from a different port than this one.
    ''' </summary>
    Const TFTP_PORT As Long = 69   'Listening port

    ''' <summary>
    ''' Payload bytes per DATA block. Block n carries file bytes starting at (n - 1) * blkSize, and
    ''' a block shorter than this (including an empty one) is the last of a transfer.
    ''' </summary>
    Private blkSize As Integer = 512
    Private WithEvents Listener As New clsSckUDP
    ''' <summary>
    ''' Worker slots 0 to 255. WorkerSockets_DataArrival uses its index argument to pick the socket
    ''' here, the stream in fStrm and the length in fLen, so all three arrays must stay in step.
    ''' </summary>
    Private Sck(255) As clsSckUDP
    Private localIp As String = "" 'The IP address of the local PC
    Private fStrm(255) As FileStream 'Store the file streams
    Private fLen(255) As Long 'Store the file sizes
    Private sPath As String = "" 'The startup path
    Private cIndex As Integer = 0 'Current index of Sck
    Private cEp As IPEndPoint 'Current endpoint

    Private WithEvents sPort As New SerialPort
    ''' <summary>
    ''' Names the current step of the serial sequence. GoNext, tmrTx_Tick and LblAnimation branch on
    ''' it, each command sender sets it, and an empty string matches no step.
    ''' </summary>
    Private sState As String = "" 'Current state of serial port
    ''' <summary>
    ''' Each image has a load command and a matching fis create command. GoNext sends the second one
    ''' only after the reply to the first reports the exact loaded range; frmMain_Load encodes all
    ''' of them to ASCII once.
    ''' </summary>
    Private Const sBoot As String = "load -r -b 0x80100000 ap61.rom" & vbCrLf
    Private Const sBootFla As String = "fis create -l 0x30000 -e 0xbfc00000 RedBoot" & vbCrLf
    Private Const sFile As String = "load -r -b 0x80100000 sqfs.ap61.bin" & vbCrLf
    Private Const sFileFla As String = "fis create -f 0xbfc30000 -e 0 rootfs" & vbCrLf
    Private Const sKernel As String = "load -r -b 0x80100000 vmlinux.ap61.bin.l7" & vbCrLf
    Private Const sWeb As String = "load -r -b 0x80100000 wbp.GENERIC.WAP2101.gw.bin" & vbCrLf
    Private Const sKernelFla As String = "fis create -l 0x90000 -f 0xbff40000 -e 0x801f8040 -r 0x80041000 vmlinux.bin.l7" & vbCrLf
    Private Const sWebFla As String = "fis create -f 0xbff30000 -e 0 web" & vbCrLf

    ''' <summary>
    ''' Built in btnOpen_Click each time the port opens, because the command embeds localIp.
    ''' </summary>
    Private bTftp() As Byte
    Private bBoot() As Byte
    Private bBootFla() As Byte
    Private bFile() As Byte
    Private bFileFla() As Byte
    Private bKernel() As Byte
    Private bKernelFla() As Byte
    Private bWeb() As Byte
    Private bWebFla() As Byte

    Private fCaption As String = ""
    ''' <summary>
    ''' Counts timer ticks while in the ctrlc state; every fifth tick adds a dot to lblMsg.
    ''' btnCtrlC_Click resets it to 0.
    ''' </summary>
    Private cnt As Integer = 0

    Private tmp As String = ""

    Private str As String = ""

    ''' <summary>
    ''' Holds the text after the last CRLF of the previous serial read, so a line split across
    ''' DataReceived events is joined back together before Proc examines it.
    ''' </summary>
    Private sLf As String = "" 'Deal with different lines come from sPort separately

    ''' <summary>
    ''' Set when the boot prompt is first seen and cleared when the run finishes or onErr runs;
    ''' FormClosing refuses to close while it is True.
    ''' </summary>
    Private isProcessing As Boolean = False 'To record whether we are in processing

#Region "Support Functions"
    ''' <summary>
    ''' Resolves the folder (with a trailing backslash) and the combined path to full paths, then
    ''' compares the prefix ignoring case. Example: base C:\app\image and name ..\a.bin resolve to
    ''' C:\app\a.bin, which does not start with C:\app\image\, so the result is False. Any exception
    ''' during path resolution also gives False.
    ''' </summary>
    Private Function IsInsideFolder(ByVal filename As String, ByVal baseDir As String) As Boolean
        Try
            Dim root As String = System.IO.Path.GetFullPath(baseDir & "\")
            Dim full As String = System.IO.Path.GetFullPath(baseDir & "\" & filename)
            Return full.StartsWith(root, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns 0 for a missing file and for an empty one alike; every caller treats 0 as "not
    ''' available".
    ''' </summary>
    Private Function GetFileLength(ByVal filename As String, ByVal path As String) As Long
        If My.Computer.FileSystem.FileExists(path & "\" & filename) Then
            Return My.Computer.FileSystem.GetFileInfo(path & "\" & filename).Length
        Else
            Return 0
        End If
    End Function
#End Region

#Region "Socket Operation"
    ' BuildErrorBytes Method
    ' Build Error Bytes for TFTP Server to send back to the user
    ' errCode    (Input) Error Number (i.e. 1 - File Not Found)
    ' errMsg     (Input) Error Message
    Private Function BuildErrorBytes(ByVal errCode As Integer, ByVal errMsg As String) As Byte()
        ' Layout: opcode (2 bytes, high first), error code (2 bytes), message bytes, then a zero
        ' terminator, so the buffer is message length + 5. Example: code 1 with a 3-byte message
        ' gives 00 05 00 01 m m m 00.
        Dim errBuff() As Byte
        Dim msgBuff() As Byte
        If errMsg.Length > 0 Then
            ' Encoding.Default is the system's ANSI code page, so non-ASCII characters in the
            ' message depend on the machine's settings.
            msgBuff = Encoding.Default.GetBytes(errMsg)
            ReDim errBuff(msgBuff.Length + 5 - 1)
            errBuff(0) = Math.Truncate(OP_ERR / 256)
            errBuff(1) = OP_ERR
            errBuff(2) = Math.Truncate(errCode / 256)
            errBuff(3) = errCode Mod 256
            Array.ConstrainedCopy(msgBuff, 0, errBuff, 4, msgBuff.Length)
            errBuff(4 + msgBuff.Length) = 0
            Return errBuff
        Else
            ' With an empty message the packet is only the 4 header bytes plus the terminator.
            ReDim errBuff(4)
            errBuff(0) = Math.Truncate(OP_ERR / 256)
            errBuff(1) = OP_ERR
            errBuff(2) = Math.Truncate(errCode / 256)
            errBuff(3) = errCode Mod 256
            errBuff(4) = 0
            Return errBuff
        End If
    End Function

    ''' <summary>
    ''' Prepends the 4-byte DATA header to dat: opcode 3, then the block number split into high and
    ''' low bytes. Example: block 300 gives 00 03 01 2C. The block number must stay below 65536 for
    ''' its high byte to fit in one byte.
    ''' </summary>
    Private Function BuildDataBytes(ByVal blk As Long, ByVal dat() As Byte)
        Dim buf() As Byte
        ReDim buf(dat.Length + 4 - 1)
        buf(0) = Math.Truncate(OP_DATA / 256)
        buf(1) = OP_DATA
        buf(2) = Math.Truncate(blk / 256)
        buf(3) = blk Mod 256
        Array.ConstrainedCopy(dat, 0, buf, 4, dat.Length)
        Return buf
    End Function

    ''' <summary>
    ''' Header-only DATA packet. It is sent when the file length is an exact multiple of blkSize, so
    ''' the last full block is followed by an empty one that ends the transfer.
    ''' </summary>
    Private Function BuildNullDataBytes(ByVal blk As Long)
        Dim buf(3) As Byte
        buf(0) = Math.Truncate(OP_DATA / 256)
        buf(1) = OP_DATA
        buf(2) = Math.Truncate(blk / 256)
        buf(3) = blk Mod 256
        Return buf
    End Function

    ''' <summary>
    ''' Scans the first total slots and returns the first one that is empty (it creates a socket
    ''' there and wires its events) or whose socket is not bound (it wires the events again). It
    ''' returns -1 when every scanned slot is in use. The caller passes 255, so slot 255 is never
    ''' examined.
    ''' </summary>
    Private Function GetFreeSckIndex(ByVal total As Integer) As Integer
        For i As Integer = 0 To total - 1
            If Sck(i) Is Nothing Then
                Sck(i) = New clsSckUDP
                Sck(i).Index = i
                AddHandler Sck(i).DataArrival, AddressOf Me.WorkerSockets_DataArrival
                AddHandler Sck(i).SocketError, AddressOf Me.WorkerSockets_SocketError
                Return i
            Else
                ' A slot whose transfer completed or failed had its handlers removed, so they are
                ' added back before the slot is reused.
                If Sck(i).isBound = False Then
                    AddHandler Sck(i).DataArrival, AddressOf Me.WorkerSockets_DataArrival
                    AddHandler Sck(i).SocketError, AddressOf Me.WorkerSockets_SocketError
                    Return i
                End If
            End If
        Next
        Return -1
    End Function
#End Region

#Region "Thread-safe UI updating functions"
    Private Delegate Sub SetRtbTextCallback(ByVal rtb As RichTextBox, ByVal text As String, ByVal isAppend As Boolean)
    ''' <summary>
    ''' DataReceived runs on a serial-port thread, so GoNext and Proc update the UI through these
    ''' helpers. When called off the UI thread, each helper re-invokes itself through Me.Invoke,
    ''' which blocks until the UI thread has run it.
    ''' </summary>
    Private Sub SetRtbText(ByVal rtb As RichTextBox, ByVal text As String, ByVal isAppend As Boolean)
        If rtb.InvokeRequired Then
            Dim d As New SetRtbTextCallback(AddressOf SetRtbText)
            Me.Invoke(d, New Object() {rtb, text, isAppend})
        Else
            ' Appending moves the caret to the end and scrolls there, so the console log follows
            ' the newest output.
            If isAppend Then
                rtb.AppendText(text)
                rtb.ScrollToCaret()
            Else
                rtb.Text = text
            End If
        End If
    End Sub

    Private Delegate Sub SetLblTextCallback(ByVal lbl As Label, ByVal text As String)
    Private Sub SetLblText(ByVal lbl As Label, ByVal text As String)
        If lbl.InvokeRequired Then
            Dim d As New SetLblTextCallback(AddressOf SetLblText)
            Me.Invoke(d, New Object() {lbl, text})
        Else
            lbl.Text = text
        End If
    End Sub

    Private Delegate Sub SetBtnStateCallback(ByVal btn As Button, ByVal enabled As Boolean)
    ''' <summary>
    ''' Re-enabling btnCtrlC this way raises btnCtrlC_EnabledChanged, which turns the image
    ''' checkboxes back on.
    ''' </summary>
    Private Sub SetBtnState(ByVal btn As Button, ByVal enabled As Boolean)
        If btn.InvokeRequired Then
            Dim d As New SetBtnStateCallback(AddressOf SetBtnState)
            Me.Invoke(d, New Object() {btn, enabled})
        Else
            btn.Enabled = enabled
        End If
    End Sub

    Private Delegate Sub SetCtrlStateCallback(ByVal ctrl As Control, ByVal enabled As Boolean)
    ''' <summary>
    ''' Works for any control; onErr uses it to restore the checkboxes and the start button from the
    ''' serial thread.
    ''' </summary>
    Private Sub SetCtrlState(ByVal ctrl As Control, ByVal enabled As Boolean)
        If ctrl.InvokeRequired Then
            Dim d As New SetCtrlStateCallback(AddressOf SetCtrlState)
            Me.Invoke(d, New Object() {ctrl, enabled})
        Else
            ctrl.Enabled = enabled
        End If
    End Sub
#End Region

#Region "Functions about COM Ports"
    ''' <summary>
    ''' Rebuilds the list from the port names the OS reports. Selecting index 0 raises
    ''' cboCOM_SelectedIndexChanged, which copies the name into sPort.PortName. With no ports found,
    ''' the Open button is disabled.
    ''' </summary>
    Private Sub ScanComPorts()
        Dim portName As String
        If cboCOM.Items.Count > 0 Then cboCOM.Items.Clear()

        For i = 0 To My.Computer.Ports.SerialPortNames.Count - 1
            portName = My.Computer.Ports.SerialPortNames(i)
            cboCOM.Items.Add(portName)

        Next
        If cboCOM.Items.Count > 0 Then
            cboCOM.SelectedIndex = 0
        Else
            btnOpen.Enabled = False
        End If
    End Sub
#End Region

#Region "Windows Form Events"
    Private Sub frmMain_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Closing the port on exit releases it for other programs.
        If Not (sPort Is Nothing) Then
            If sPort.IsOpen Then sPort.Close()
        End If
    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Cancelling keeps the form open while a sequence is in progress, because closing would
        ' drop the serial session and the TFTP transfers partway through.
        If isProcessing Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Order matters: the image folder and local address are resolved before the listener binds. If
    ''' no address is found, the handler returns before the serial port, baud selection and command
    ''' bytes are set up.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Proc("test test" & vbCrLf)

        sPath = Application.StartupPath & "\image"

        Dim aIP As IPAddress
        ' Keeps the last IPv4 address of this host whose text contains 192.168.1.; a non-empty
        ' LocalIp app setting then overrides whatever was found.
        For Each aIP In Dns.GetHostEntry(Dns.GetHostName()).AddressList
            If aIP.AddressFamily = AddressFamily.InterNetwork Then
                If aIP.ToString.IndexOf("192.168.1.") >= 0 Then
                    localIp = aIP.ToString
                End If
            End If
        Next
        If ConfigurationManager.AppSettings("LocalIp") <> "" Then localIp = ConfigurationManager.AppSettings("LocalIp")

        If localIp.Length > 0 Then
            Listener.Bind(localIp, TFTP_PORT)
        Else
            MessageBox.Show("Please add an IP address (192.168.1.*) to the network adapter of this computer." & vbCrLf & vbCrLf & _
                         "And restart this program.", "Invalid IP Address", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' Replaces the SerialPort before any name or baud is set. Because the field is declared
        ' WithEvents, sPort_DataReceived stays attached to the new instance.
        sPort = New SerialPort
        ScanComPorts()

        ' Selecting a baud entry raises cboBaud_SelectedIndexChanged, which sets sPort.BaudRate
        ' from the entry's text.
        cboBaud.SelectedIndex = 2

        bBoot = Encoding.ASCII.GetBytes(sBoot)
        bBootFla = Encoding.ASCII.GetBytes(sBootFla)
        bFile = Encoding.ASCII.GetBytes(sFile)
        bFileFla = Encoding.ASCII.GetBytes(sFileFla)
        bKernel = Encoding.ASCII.GetBytes(sKernel)
        bKernelFla = Encoding.ASCII.GetBytes(sKernelFla)
        bWeb = Encoding.ASCII.GetBytes(sWeb)
        bWebFla = Encoding.ASCII.GetBytes(sWebFla)

    End Sub
#End Region

#Region "Buttons"
    ''' <summary>
    ''' The button's caption doubles as its state. &amp;Open opens the port with the chosen name and
    ''' baud and locks both combo boxes; &amp;Close closes the port and unlocks them.
    ''' </summary>
    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click
        If btnOpen.Text = "&Open" Then
            If sPort.IsOpen Then
                sPort.Close()
            End If

            Try
                sPort.Open()

                cboCOM.Enabled = False
                cboBaud.Enabled = False

                btnOpen.Text = "&Close"
                ' Stops any Ctrl-C ticks left from an earlier run; only btnCtrlC_Click starts the
                ' timer again.
                tmrTx.Enabled = False

                bTftp = Encoding.ASCII.GetBytes("ip_address -l 192.168.1.254 -h " & localIp & vbCrLf)

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Open COM port error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try

        ElseIf btnOpen.Text = "&Close" Then
            sPort.Close()

            cboCOM.Enabled = True
            cboBaud.Enabled = True
            btnCtrlC.Enabled = True

            btnOpen.Text = "&Open"

        End If
    End Sub

    Private Sub btnComRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnComRefresh.Click
        If Not (sPort Is Nothing) Then
            ScanComPorts()
        End If
    End Sub

    Private Sub EnableCheckBox(ByVal ToEnable As Boolean)
        chkBoot.Enabled = ToEnable
        chkFile.Enabled = ToEnable
        chkKernel.Enabled = ToEnable
        chkWeb.Enabled = ToEnable
    End Sub

    ''' <summary>
    ''' Starts a run. It needs at least one image checked and the port open; then the timer sends
    ''' Ctrl-C on each tick in state ctrlc until GoNext sees the prompt. The checkboxes stay locked
    ''' for the whole run and come back when btnCtrlC is re-enabled.
    ''' </summary>
    Private Sub btnCtrlC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCtrlC.Click
        Dim c As Boolean = chkBoot.Checked Or chkFile.Checked Or chkKernel.Checked Or chkWeb.Checked

        If Not c Then
            MessageBox.Show("You select nothing to upgrade!", "Nothing to upgrade", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        If sPort.IsOpen Then
            tmrTx.Enabled = True
            sState = "ctrlc"
            btnCtrlC.Enabled = False

            lblMsg.Text = "WIZ610wi is now booting"

            If chkBoot.Checked Then
                lblBoot.Text = "Ready"
            End If

            If chkFile.Checked Then
                lblFile.Text = "Ready"
            End If

            If chkKernel.Checked Then
                lblKernel.Text = "Ready"
            End If

            If chkWeb.Checked Then
                lblWeb.Text = "Ready"
            End If

            EnableCheckBox(False)
        Else
            MessageBox.Show("Please open the COM port firstly.", "ERRRRROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

        ' Restarts the tick count used by the dot animation in tmrTx_Tick.
        cnt = 0

    End Sub
#End Region

    ''' <summary>
    ''' Runs after every serial read. While a flash step waits for its completion line, it adds one
    ''' dot to that image's label and resets the label to Flashing once the text reaches 25
    ''' characters. Example: Flashing... (11 characters) gains a dot per read until it reaches 25,
    ''' then starts over.
    ''' </summary>
    Private Sub LblAnimation()
        Select Case sState
            Case "yesflashingboot"
                If lblBoot.Text.Length < 25 Then
                    SetLblText(lblBoot, lblBoot.Text & ".")
                Else
                    SetLblText(lblBoot, "Flashing")
                End If
            Case "yesflashingfilesystem"
                If lblFile.Text.Length < 25 Then
                    SetLblText(lblFile, lblFile.Text & ".")
                Else
                    SetLblText(lblFile, "Flashing")
                End If
            Case "yesflashingkernel"
                If lblKernel.Text.Length < 25 Then
                    SetLblText(lblKernel, lblKernel.Text & ".")
                Else
                    SetLblText(lblKernel, "Flashing")
                End If
            Case "yesflashingweb"
                If lblWeb.Text.Length < 25 Then
                    SetLblText(lblWeb, lblWeb.Text & ".")
                Else
                    SetLblText(lblWeb, "Flashing")
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Reads everything buffered and echoes it to rtbMsg. It then prepends the unfinished line kept
    ''' in sLf and lets Proc consume the complete lines; whatever follows the last CRLF is stored
    ''' back in sLf for the next read.
    ''' </summary>
    Private Sub sPort_DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles sPort.DataReceived
        Dim bytesIn As Short = 0
        bytesIn = sPort.BytesToRead
        If bytesIn > 0 Then
            Dim b(bytesIn - 1) As Byte
            sPort.Read(b, 0, bytesIn)
            str = System.Text.Encoding.ASCII.GetString(b)
            SetRtbText(rtbMsg, str, True)

            str = sLf & str
            sLf = Proc(str)
            LblAnimation()

        End If
    End Sub

    ''' <summary>
    ''' Splits s at its last CRLF. The part before is split on CR, and each non-blank trimmed piece
    ''' goes to GoNext in order; the remainder is returned to be held for the next read. Example: a
    ''' CRLF b CRLF c sends a, then b, and returns c.
    ''' </summary>
    Private Function Proc(ByVal s As String) As String
        Dim i As Integer = s.LastIndexOf(vbCrLf)
        ' With no CRLF the whole text is held. The exception is the continue (y/n)? prompt, which
        ' is never followed by a line end: it goes to GoNext at once, and nothing is held.
        If i = -1 Then
            'Check whether RedBoot asks user to press y or n
            If s.IndexOf("continue (y/n)? ") >= 0 Then
                GoNext(s)
                Return ""
            End If

            Return s
        End If

        Dim lf As String = s.Substring(s.LastIndexOf(vbCrLf) + 2, s.Length - s.LastIndexOf(vbCrLf) - 2)
        s = s.Substring(0, s.LastIndexOf(vbCrLf))

        Dim splString() As String
        ' Splitting on CR alone leaves a leading LF on each later piece, and Trim removes it.
        splString = s.Split(vbCr)
        If splString.Length > 0 Then
            For j = 0 To splString.Length - 1
                If splString(j).Trim.Length > 0 Then
                    GoNext(splString(j).Trim)
                End If
            Next
        End If

        Return lf
    End Function

    ''' <summary>
    ''' Aborts the run. It closes every worker socket and unhooks its events, closes every open
    ''' stream, restores the checkboxes and start button, puts each checked image label back to
    ''' Ready, shows msg and clears isProcessing.
    ''' </summary>
    Private Sub onErr(ByVal msg As String)
        For i As Integer = 0 To 255
            If Sck(i) IsNot Nothing Then 'Close all the opening sockets
                Sck(i).Close()
                RemoveHandler Sck(i).DataArrival, AddressOf Me.WorkerSockets_DataArrival
                RemoveHandler Sck(i).SocketError, AddressOf Me.WorkerSockets_SocketError
            End If
            If fStrm(i) IsNot Nothing Then 'Close all file streams
                fLen(i) = 0
                fStrm(i).Close()
            End If
        Next

        SetCtrlState(chkBoot, True)
        SetCtrlState(chkFile, True)
        SetCtrlState(chkKernel, True)
        SetCtrlState(chkWeb, True)
        SetCtrlState(btnCtrlC, True)

        If chkBoot.Checked Then
            SetLblText(lblBoot, "Ready")
        End If

        If chkFile.Checked Then
            SetLblText(lblFile, "Ready")
        End If

        If chkKernel.Checked Then
            SetLblText(lblKernel, "Ready")
        End If

        If chkWeb.Checked Then
            SetLblText(lblWeb, "Ready")
        End If

        SetLblText(lblMsg, "Error! Please check your board and retry it.")

        MessageBox.Show(msg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        isProcessing = False
    End Sub

    ''' <summary>
    ''' Handles one step per console line: the case for sState looks for the reply it is waiting for
    ''' and sends the next command, which sets the new state. Images always run in the order boot,
    ''' file system, kernel, web, skipping unchecked ones. Each image is loaded, then flashed on the
    ''' exact loaded-range line, answered with y at the confirm prompt, and finished on the Program
    ''' from line. Lines containing Error call onErr; any other line is ignored.
    ''' </summary>
    Private Sub GoNext(ByVal str As String)
        Select Case sState
            Case "ctrlc"
                ' The prompt stops the Ctrl-C timer and marks the run as in progress; the code
                ' then pauses 500 ms before writing the TFTP command.
                If str.IndexOf("RedBoot>") >= 0 Then
                    isProcessing = True
                    tmrTx.Enabled = False
                    sState = ""
                    Thread.Sleep(500)
                    SetTftp()
                    SetLblText(lblMsg, "Please keep WIZ610wi powered ON!")
                End If
            Case "tftp"
                ' Default server: marks the reply to the TFTP command, and the first checked image
                ' in the fixed order starts loading.
                If str.IndexOf("Default server:") >= 0 Then
                    If chkBoot.Checked Then
                        Loadboot()
                        SetLblText(lblBoot, "Loading...")
                    ElseIf chkFile.Checked Then
                        LoadFileSystem()
                    ElseIf chkKernel.Checked Then
                        LoadKernel()
                    ElseIf chkWeb.Checked Then
                        LoadWeb()
                    Else
                        isProcessing = False
                        MessageBox.Show("You selected nothing to upgrade!")
                    End If
                ElseIf str.IndexOf("Error") >= 0 Then
                    onErr(str)
                End If

            Case "loadboot"
                ' The match is on the exact range reported for the expected image. A reply for an
                ' image of a different size will not match, so that line falls through to the
                ' Loading... branch.
                If str.IndexOf("Raw file loaded 0x80100000-0x80127f57, assumed entry at 0x80100000") >= 0 Then
                    FlashingBoot()
                    SetLblText(lblBoot, "Loaded")
                ElseIf str.IndexOf("Error") >= 0 Or str.IndexOf("timed out") >= 0 Then
                    onErr(str)
                Else
                    SetLblText(lblBoot, "Loading...")
                End If


            Case "flashingboot"
                ' The confirm prompt contains y/n and reaches here through Proc before any line
                ' end. SendYes answers it and moves the state to yesflashingboot.
                If str.IndexOf("y/n") >= 0 Then
                    SendYes("flashingboot")
                    SetLblText(lblBoot, "Flashing...")
                    cnt = 0
                ElseIf str.IndexOf("Error") >= 0 Then
                    onErr(str)
                End If

            Case "loadkernel"
                If str.IndexOf("Raw file loaded 0x80100000-0x8018ffff, assumed entry at 0x80100000") >= 0 Then
                    FlashingKernel()
                    SetLblText(lblKernel, "Loaded")
                ElseIf str.IndexOf("Error") >= 0 Or str.IndexOf("timed out") >= 0 Then
                    onErr(str)
                Else
                    SetLblText(lblKernel, "Loading...")

                End If

            Case "flashingkernel"
                If str.IndexOf("y/n") >= 0 Then
                    SendYes("flashingkernel")
                    SetLblText(lblKernel, "Flashing")
                ElseIf str.IndexOf("Error") >= 0 Then
                    onErr(str)
                End If

            Case "loadfilesystem"
                If str.IndexOf("Raw file loaded 0x80100000-0x80275fff, assumed entry at 0x80100000") >= 0 Then
                    FlashingFileSystem()
                    SetLblText(lblFile, "Loaded")
                ElseIf str.IndexOf("Error") >= 0 Or str.IndexOf("timed out") >= 0 Then
                    onErr(str)
                Else
                    SetLblText(lblFile, "Loading...")
                End If

            Case "flashingfilesystem"
                If str.IndexOf("y/n") >= 0 Then
                    SendYes("flashingfilesystem")
                    SetLblText(lblFile, "Flashing")
                ElseIf str.IndexOf("Error") >= 0 Then
                    onErr(str)
                End If

            Case "loadweb"
                If str.IndexOf("Raw file loaded 0x80100000-0x8010fe5f, assumed entry at 0x80100000") >= 0 Then
                    FlashingWeb()
                    SetLblText(lblWeb, "Loaded")
                ElseIf str.IndexOf("Error") >= 0 Or str.IndexOf("timed out") >= 0 Then
                    onErr(str)
                Else
                    SetLblText(lblWeb, "Loading...")
                End If

            Case "flashingweb"
                If str.IndexOf("y/n") >= 0 Then
                    SendYes("flashingweb")
                    SetLblText(lblWeb, "Flashing...")
                ElseIf str.IndexOf("Error") >= 0 Then
                    onErr(str)
                End If

            ' All four flash steps wait for the same Program from line. On that line the next
            ' checked image after this one starts; if none remain, the run ends with the start
            ' button re-enabled, sState cleared and isProcessing reset.
            Case "yesflashingboot"
                If str.IndexOf("Program from 0x80ff0000-0x81000000 at 0xbffe0000: .") >= 0 Then
                    SetLblText(lblBoot, "Finished!")
                    If chkFile.Checked Then
                        LoadFileSystem()
                    ElseIf chkKernel.Checked Then
                        LoadKernel()
                    ElseIf chkWeb.Checked Then
                        LoadWeb()
                    Else
                        SetBtnState(btnCtrlC, True)
                        SetLblText(lblMsg, "Upadating WIZ610Wi over, please reboot it.")
                        sState = ""
                        isProcessing = False

                        MessageBox.Show("Updating WIZ610wi finished!" & vbCrLf & _
                                        "You can reboot it to get the new kernel work.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If

                ElseIf str.IndexOf("Error") >= 0 Then
                    onErr(str)
                End If

            Case "yesflashingfilesystem"
                If str.IndexOf("Program from 0x80ff0000-0x81000000 at 0xbffe0000: .") >= 0 Then
                    SetLblText(lblFile, "Finished!")
                    If chkKernel.Checked Then
                        LoadKernel()
                    ElseIf chkWeb.Checked Then
                        LoadWeb()
                    Else
                        SetBtnState(btnCtrlC, True)
                        SetLblText(lblMsg, "Upadating WIZ610Wi over, please reboot it.")
                        sState = ""
                        isProcessing = False

                        MessageBox.Show("Updating WIZ610wi finished!" & vbCrLf & _
                                        "You can reboot it to get the new kernel work.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If

                ElseIf str.IndexOf("Error") >= 0 Or str.IndexOf("timed out") >= 0 Then
                    onErr(str)
                End If

            Case "yesflashingkernel"
                If str.IndexOf("Program from 0x80ff0000-0x81000000 at 0xbffe0000: .") >= 0 Then
                    SetLblText(lblKernel, "Finished!")
                    If chkWeb.Checked Then
                        LoadWeb()
                    Else
                        SetBtnState(btnCtrlC, True)
                        SetLblText(lblMsg, "Upadating WIZ610Wi over, please reboot it.")
                        sState = ""
                        isProcessing = False

                        MessageBox.Show("Updating WIZ610wi finished!" & vbCrLf & _
                                        "You can reboot it to get the new kernel work.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If

                ElseIf str.IndexOf("Error") >= 0 Then
                    onErr(str)
                End If

            ' Web is last in the order, so its completion always ends the run.
            Case "yesflashingweb"
                If str.IndexOf("Program from 0x80ff0000-0x81000000 at 0xbffe0000: .") >= 0 Then
                    SetLblText(lblWeb, "Finished!")
                    SetBtnState(btnCtrlC, True)
                    SetLblText(lblMsg, "Upadating WIZ610Wi over, please reboot it.")
                    sState = ""
                    isProcessing = False

                    MessageBox.Show("Updating WIZ610wi finished!" & vbCrLf & _
                                    "You can reboot it to get the new kernel work.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ElseIf str.IndexOf("Error") >= 0 Then
                    onErr(str)
                End If

        End Select
    End Sub


#Region "Timers"

    ''' <summary>
    ''' Sends block 1 with up to blkSize bytes, read from the stream's current position. The stream
    ''' must be at offset 0 for this to be the file's first block.
    ''' </summary>
    Private Sub ReTxFirstBlk(ByVal idx As Integer, ByVal remoteEp As IPEndPoint)
        If fLen(idx) > blkSize Then
            Dim b(blkSize - 1) As Byte
            fStrm(idx).Read(b, 0, blkSize)
            Sck(idx).SendTo(BuildDataBytes(1, b), remoteEp)
        Else
            Dim b(fLen(idx) - 1) As Byte
            fStrm(idx).Read(b, 0, fLen(idx))
            Sck(idx).SendTo(BuildDataBytes(1, b), remoteEp)
        End If
    End Sub

    ''' <summary>
    ''' In state ctrlc, writes the Ctrl-C byte (3) on every tick until GoNext sees the prompt and
    ''' stops the timer. Every fifth tick adds a dot to lblMsg, which resets to its base text once
    ''' it reaches 53 characters.
    ''' </summary>
    Private Sub tmrTx_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrTx.Tick
        Dim b() As Byte
        Select Case sState
            Case "ctrlc"
                If sPort.IsOpen Then
                    ReDim b(0)
                    b(0) = 3
                    sPort.Write(b, 0, 1)

                    sState = "ctrlc" 'Still in ctrlc state
                    cnt = cnt + 1

                    If cnt = 5 Then
                        cnt = 0
                        If lblMsg.Text.Length < 53 Then
                            lblMsg.Text = lblMsg.Text & "."
                        Else
                            lblMsg.Text = "WIZ610wi is now booting"
                        End If
                    End If

                End If
        End Select
    End Sub
#End Region

    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        rtbMsg.Text = ""
    End Sub

#Region "Procedures from UI buttons"
    ''' <summary>
    ''' Each sender below writes its pre-encoded command only when the port is open, then sets
    ''' sState to the step whose reply GoNext waits for. With the port closed, nothing is sent and
    ''' the state does not change.
    ''' </summary>
    Private Sub SetTftp()
        If sPort.IsOpen Then
            sPort.Write(bTftp, 0, bTftp.Length)

            sState = "tftp"

        End If
    End Sub

    Private Sub Loadboot()
        If sPort.IsOpen Then
            sPort.Write(bBoot, 0, bBoot.Length)
            sState = "loadboot"
        End If

    End Sub

    Private Sub FlashingBoot()
        If sPort.IsOpen Then
            sPort.Write(bBootFla, 0, bBootFla.Length)
            sState = "flashingboot"
        End If
    End Sub

    ''' <summary>
    ''' Answers the confirm prompt with y and CRLF. The new state is yes followed by the given step
    ''' name; for example, flashingkernel becomes yesflashingkernel, which is the name GoNext and
    ''' LblAnimation match.
    ''' </summary>
    Private Sub SendYes(ByVal stat As String)
        If sPort.IsOpen Then
            Dim b() As Byte
            b = System.Text.Encoding.ASCII.GetBytes("y" & vbCrLf)
            sPort.Write(b, 0, b.Length)

            sState = "yes" & stat

        End If
    End Sub

    Private Sub LoadFileSystem()
        If sPort.IsOpen Then
            sPort.Write(bFile, 0, bFile.Length)
            sState = "loadfilesystem"
        End If
    End Sub

    Private Sub FlashingFileSystem()
        If sPort.IsOpen Then
            sPort.Write(bFileFla, 0, bFileFla.Length)
            sState = "flashingfilesystem"
        End If
    End Sub

    Private Sub LoadKernel()
        If sPort.IsOpen Then
            sPort.Write(bKernel, 0, bKernel.Length)
            sState = "loadkernel"

        End If
    End Sub

    Private Sub FlashingKernel()
        If sPort.IsOpen Then
            sPort.Write(bKernelFla, 0, bKernelFla.Length)
            sState = "flashingkernel"
        End If
    End Sub

    Private Sub LoadWeb()
        If sPort.IsOpen Then
            sPort.Write(bWeb, 0, bWeb.Length)
            sState = "loadweb"

        End If
    End Sub

    Private Sub FlashingWeb()
        If sPort.IsOpen Then
            sPort.Write(bWebFla, 0, bWebFla.Length)
            sState = "flashingweb"
        End If
    End Sub

#End Region

#Region "Listener events"
    ''' <summary>
    ''' Acts only on read requests arriving on port 69; other opcodes are ignored. The name must
    ''' resolve inside the image folder and name a non-empty file, or a file-not-found packet is
    ''' sent back from the listener. Otherwise a worker slot is bound, the file is opened and block
    ''' 1 goes out from the worker, which then handles the client's ACKs.
    ''' </summary>
    Private Sub Listener_DataArrival(ByVal len As Integer, ByVal dat() As Byte, ByVal remoteEp As System.Net.IPEndPoint, ByVal index As Integer) Handles Listener.DataArrival
        If (len <= 2) Then Exit Sub
        ' The opcode is read high byte first: bytes 00 01 give 1, a read request.
        Dim op As Integer = dat(0) * 256 + dat(1)
        Select Case op
            Case OP_ACK
            Case OP_ERR
            Case OP_RRQ
                Dim sep As Integer = 0
                For i = 2 To dat.Length - 1
                    If dat(i) = 0 Then
                        sep = i
                        Exit For
                    End If
                Next
                If sep <= 0 Then Exit Sub
                Dim fModeSep As Integer = 0
                For i = sep + 1 To dat.Length - 1
                    If dat(i) = 0 Then
                        fModeSep = i
                        Exit For
                    End If
                Next
                ' Example: 00 01 a.bin 00 octet 00 gives sep 7, so the name is bytes 2 to 6
                ' (a.bin), and the mode runs from byte 8 up to the zero at 13 (octet).
                Dim fName As String = System.Text.Encoding.Default.GetString(dat, 2, sep - 2)
                Dim fMode As String = System.Text.Encoding.Default.GetString(dat, sep + 1, fModeSep - sep - 1)
                Dim fLength As Long = 0
                If IsInsideFolder(fName, sPath) Then fLength = GetFileLength(fName, sPath)
                If fLength = 0 Then
                    Listener.SendTo(BuildErrorBytes(ER_FILE_NOT_FOUND, "Sorry, I have no this file~"), remoteEp)
                    Exit Sub
                Else
                    Dim tmpIdx As Integer = GetFreeSckIndex(255)
                    cIndex = tmpIdx
                    cEp = remoteEp
                    ' Binding to port 0 gives the transfer its own socket; the client takes the
                    ' source of the first DATA packet as the transfer's peer.
                    Sck(tmpIdx).Bind(localIp, 0)
                    fLen(tmpIdx) = fLength
                    fStrm(tmpIdx) = New FileStream(sPath & "\" & fName, FileMode.Open, FileAccess.Read, FileShare.Read)
                    Thread.Sleep(500) 'Wait for starting another thread
                    ' Block 1 holds the first min(fLen, blkSize) bytes. A file of exactly 512
                    ' bytes sends a full block here, and the empty block follows when that block
                    ' is acknowledged.
                    If fLen(tmpIdx) > blkSize Then
                        Dim b(blkSize - 1) As Byte
                        fStrm(tmpIdx).Read(b, 0, blkSize)
                        Sck(tmpIdx).SendTo(BuildDataBytes(1, b), remoteEp)
                    Else
                        Dim b(fLen(tmpIdx) - 1) As Byte
                        fStrm(tmpIdx).Read(b, 0, fLen(tmpIdx))
                        Sck(tmpIdx).SendTo(BuildDataBytes(1, b), remoteEp)
                    End If
                End If
            Case OP_WRQ
            Case OP_DATA
        End Select
    End Sub

    Private Sub Listener_SocketError(ByVal err As System.Exception, ByVal idx As Integer) Handles Listener.SocketError
        MessageBox.Show(err.ToString, "listener")
    End Sub
#End Region

#Region "Worker socket events"
    ''' <summary>
    ''' Acts only on ACKs. ACK n confirms block n, so block n + 1 starts at byte n * blkSize. The
    ''' stream is repositioned on every ACK, so a repeated ACK resends the same block. Example for a
    ''' 1000-byte file: ACK 1 gives pos 512 with 488 bytes left, so block 2 carries 488 bytes; ACK 2
    ''' gives pos 1024, which is past 1000, so the slot is closed.
    ''' </summary>
    Private Sub WorkerSockets_DataArrival(ByVal len As Integer, ByVal dat() As Byte, ByVal remoteEp As System.Net.IPEndPoint, ByVal index As Integer)
        If (len <= 2) Then Exit Sub
        Dim op As Integer = dat(0) * 256 + dat(1)
        Select Case op
            Case OP_ACK
                Dim blk As Long = dat(2) * 256 + dat(3)
                Dim pos As Long = blk * blkSize  'here we get the position the retransmit file should seek, data will commence at pos
                ' The branches in order: a full block, an empty block at the exact end, transfer
                ' complete, and a partial final block.
                If (fLen(index) - pos >= blkSize) Then
                    Dim buf(blkSize - 1) As Byte
                    fStrm(index).Seek(pos, SeekOrigin.Begin)
                    fStrm(index).Read(buf, 0, blkSize)
                    Sck(index).SendTo(BuildDataBytes(blk + 1, buf), remoteEp)
                ElseIf fLen(index) = pos Then  'empty, zero-length data block is required to signal end of transfer:  RFC 1350 sec.5.
                    Sck(index).SendTo(BuildNullDataBytes(blk + 1), remoteEp)
                ElseIf fLen(index) < pos Then
                    fStrm(index).Close()   'close stream
                    Sck(index).Close()
                    RemoveHandler Sck(index).DataArrival, AddressOf Me.WorkerSockets_DataArrival
                    RemoveHandler Sck(index).SocketError, AddressOf Me.WorkerSockets_SocketError
                    Exit Sub
                Else
                    Dim buf(fLen(index) - pos - 1) As Byte
                    fStrm(index).Seek(pos, SeekOrigin.Begin)
                    fStrm(index).Read(buf, 0, buf.Length)
                    Sck(index).SendTo(BuildDataBytes(blk + 1, buf), remoteEp)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Closes the slot's stream and zeroes its length; the socket itself is left as it is.
    ''' </summary>
    Private Sub WorkerSockets_SocketError(ByVal err As System.Exception, ByVal idx As Integer)
        fStrm(idx).Close()
        fLen(idx) = 0
        MessageBox.Show(err.ToString, "Worker")
    End Sub


#End Region

#Region "CheckBox"
    ''' <summary>
    ''' Checking the box validates ap61.rom in the image folder. A missing or empty file unchecks
    ''' it; a length other than 163672 asks the user and unchecks on No. Setting Checked to False
    ''' inside this handler runs it again, and that second run sets Not selected.
    ''' </summary>
    Private Sub chkBoot_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkBoot.CheckedChanged
        If chkBoot.Checked Then
            Dim len As Long = GetFileLength("ap61.rom", sPath)
            If len > 0 Then
                If len <> 163672 Then
                    Dim result As DialogResult
                    result = MessageBox.Show("The length of Bootloader file (ap61.rom) is NOT correct!" & vbCrLf & _
                                             "Please download it again and copy it to the follow directory: " & vbCrLf & _
                                             sPath & vbCrLf & vbCrLf & _
                                             "If you want to upgrade bootload with this file, Please click ""Yes""." & vbCrLf, _
                                             "Invalid Boot File Length", MessageBoxButtons.YesNo)
                    If result = DialogResult.No Then
                        chkBoot.Checked = False
                        lblBoot.Text = "Not selected"
                    End If
                Else
                    lblBoot.Text = "Ready"
                End If
            Else
                MessageBox.Show("The Bootload file (ap61.rom) does NOT exist in the follow directory: " & vbCrLf & sPath, "No Bootloader File", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                chkBoot.Checked = False
                lblBoot.Text = "Not selected"
            End If
        Else
            lblBoot.Text = "Not selected"
        End If
    End Sub

    ''' <summary>
    ''' The other images are checked only for presence and a non-zero length.
    ''' </summary>
    Private Sub chkFile_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFile.CheckedChanged
        If chkFile.Checked Then
            Dim len As Long = GetFileLength("sqfs.ap61.bin", sPath)
            If len > 0 Then
                lblFile.Text = "Ready"
            Else
                MessageBox.Show("The image file (sqfs.ap61.bin) does NOT exist in the follow directory: " & vbCrLf & sPath, "No Image File", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                chkFile.Checked = False
                lblFile.Text = "Not selected"
            End If
        Else
            lblFile.Text = "Not selected"
        End If
    End Sub

    Private Sub chkKernel_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkKernel.CheckedChanged
        If chkKernel.Checked Then
            Dim len As Long = GetFileLength("vmlinux.ap61.bin.l7", sPath)
            If len > 0 Then
                lblKernel.Text = "Ready"
            Else
                MessageBox.Show("The image file (vmlinux.ap61.bin.l7) does NOT exist in the follow directory: " & vbCrLf & sPath, "No Image File", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                chkKernel.Checked = False
                lblKernel.Text = "Not selected"
            End If
        Else
            lblKernel.Text = "Not selected"
        End If
    End Sub

    Private Sub chkWeb_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkWeb.CheckedChanged
        If chkWeb.Checked Then
            Dim len As Long = GetFileLength("wbp.GENERIC.WAP2101.gw.bin", sPath)
            If len > 0 Then
                lblWeb.Text = "Ready"
            Else
                MessageBox.Show("The image file (wbp.GENERIC.WAP2101.gw.bin) does NOT exist in the follow directory: " & vbCrLf & sPath, "No Image File", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                chkWeb.Checked = False
                lblWeb.Text = "Not selected"
            End If
        Else
            lblWeb.Text = "Not selected"
        End If
    End Sub

    ''' <summary>
    ''' Re-enables the checkboxes whenever the start button comes back on, whether after a finished
    ''' run or after onErr; disabling the button leaves them as they are.
    ''' </summary>
    Private Sub btnCtrlC_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCtrlC.EnabledChanged
        If btnCtrlC.Enabled = True Then
            EnableCheckBox(True)
        End If
    End Sub


    ''' <summary>
    ''' SerialPort does not allow PortName to change while the port is open, so an open port is
    ''' closed first; the new name takes effect on the next Open.
    ''' </summary>
    Private Sub cboCOM_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboCOM.SelectedIndexChanged
        If sPort.IsOpen Then
            sPort.Close()
        End If
        sPort.PortName = cboCOM.Text
    End Sub

    Private Sub cboBaud_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboBaud.SelectedIndexChanged
        If sPort.IsOpen Then
            sPort.Close()
        End If
        ' The entry text is converted with CLng, so every entry in the baud list must be numeric.
        sPort.BaudRate = CLng(cboBaud.Text)
    End Sub
#End Region

End Class
