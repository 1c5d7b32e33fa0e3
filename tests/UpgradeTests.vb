Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public Class UpgradeTests
    ''' <summary>
    ''' The board saves each flashed image in this folder, under the name given to fis create.
    ''' </summary>
    Private ReadOnly FlashDir As String = Path.Combine(Path.GetTempPath(), "garbenex-test-flash")

    <Fact>
    Public Sub EachChosenImageIsLoadedAndFlashedInOrder()
        ' Keeps the bytes written for each image, to compare with what the board flashed.
        Dim sent = Images.ToDictionary(Function(i) i.Key, Function(i) MakeImage(i.Key, i.Value))
        ' Deleting the folder first ensures that every flashed file comes from this run.
        If Directory.Exists(FlashDir) Then Directory.Delete(FlashDir, True)
        Dim board = StartBoard(FlashDir)
        Try
            OpenPort(Port)
            Run(Sub()
                    ' All four boxes are checked before btnCtrlC starts the run, so every image
                    ' takes part in it.
                    Array.ForEach(Boxes, Sub(b) b.Checked = True)
                    Win.btnClear.PerformClick()
                    Win.btnCtrlC.PerformClick()
                End Sub)
            ' Waiting for this label puts the Close below inside the running upgrade.
            WaitFor(Function() Run(Function() Win.lblMsg.Text) = "Please keep WIZ610wi powered ON!", "the board's prompt")
            Run(Sub() Win.Close())
            Assert.False(Win.IsDisposed) 'The window can't be closed while it runs
            Assert.Contains("finished", Dialog("Information"))
            Assert.Equal({"Finished!", "Finished!", "Finished!", "Finished!"}, Run(Function() Labels.Select(Function(l) l.Text).ToArray()))
            Assert.EndsWith("please reboot it.", Run(Function() Win.lblMsg.Text))
            ' These are the names the board flashed, in the same order as Images, so index i pairs
            ' each image with its flash file.
            Dim flashed = {"RedBoot", "rootfs", "vmlinux.bin.l7", "web"}
            For i = 0 To 3
                Assert.Equal(sent(Images.Keys(i)), File.ReadAllBytes(Path.Combine(FlashDir, flashed(i))))
            Next
            Dim console As String = Run(Function() Win.rtbMsg.Text)
            ' Each image's position in the console. Ascending positions mean the images were
            ' loaded in the order of Images.
            Dim loads = Images.Keys.Select(Function(name) console.IndexOf("load -r -b 0x80100000 " & name)).ToArray()
            Assert.Equal(loads.OrderBy(Function(at) at), loads)
        Finally
            ' Finish stops the board process and resets the port and boxes, even when an assertion
            ' fails.
            Finish(board)
        End Try
    End Sub

    <Fact>
    Public Sub NothingChosenPortClosedOrABoardErrorStopsTheUpgrade()
        ' With no box checked, the click only warns.
        Assert.Contains("nothing to upgrade", Dialog(Sub() Win.btnCtrlC.PerformClick(), "Nothing to upgrade"))
        MakeImage("vmlinux.ap61.bin.l7", Images("vmlinux.ap61.bin.l7"))
        Run(Sub() Win.chkKernel.Checked = True)
        ' With a box checked but the port closed, the click warns under this caption instead.
        Assert.Contains("open the COM port", Dialog(Sub() Win.btnCtrlC.PerformClick(), "ERRRRROR"))
        Dim board = StartBoard(FlashDir)
        Try
            OpenPort(Port)
            ' Deleting the checked image after the port opens makes the run meet an error on it.
            File.Delete(Path.Combine(ImageDir, "vmlinux.ap61.bin.l7"))
            Run(Sub() Win.btnCtrlC.PerformClick())
            Assert.Contains("Error", Dialog("Error"))
            ' After the error, the kernel label goes back to Ready and the message asks for a
            ' retry.
            Assert.Equal("Ready", Run(Function() Win.lblKernel.Text))
            Assert.Equal("Error! Please check your board and retry it.", Run(Function() Win.lblMsg.Text))
        Finally
            Finish(board)
        End Try
    End Sub

    <Fact>
    Public Sub AnErrorOnTheServerAddressOrATimedOutLoadStopsTheRunAndItsTransfers()
        MakeImage("vmlinux.ap61.bin.l7", Images("vmlinux.ap61.bin.l7"))
        Run(Sub() Win.chkKernel.Checked = True)
        ' A TFTP read request in octet mode for the kernel image, built the same way as the
        ' board's Fetch.
        Dim rrq() As Byte = Encoding.ASCII.GetBytes(ChrW(0) & ChrW(1) & "vmlinux.ap61.bin.l7" & ChrW(0) & "octet" & ChrW(0))
        Dim worker As IPEndPoint = Nothing
        'The test plays the board on its end of the pty
        Using client As New UdpClient, input As New FileStream(BoardEnd, FileMode.Open, FileAccess.Read, FileShare.ReadWrite),
              output As New FileStream(BoardEnd, FileMode.Open, FileAccess.Write, FileShare.ReadWrite)
            ' Reads what the program types until the given byte arrives (3 for Ctrl-C, 13 for the
            ' CR that ends a command), then writes one line back as the board would.
            Dim answer = Sub(until As Integer, line As String)
                             Do Until input.ReadByte() = until
                             Loop
                             Dim b() As Byte = Encoding.ASCII.GetBytes(line & vbCrLf)
                             output.Write(b, 0, b.Length)
                             output.Flush()
                         End Sub
            client.Client.ReceiveTimeout = 3000
            client.Send(rrq, rrq.Length, "127.0.0.1", 69)
            ' The server answers from a new endpoint, kept in worker. Block 1 is never
            ' acknowledged, so only the run's error can end this transfer.
            client.Receive(worker) 'Block 1 of a transfer that the error cuts off
            Try
                OpenPort(Port)
                Run(Sub() Win.btnCtrlC.PerformClick())
                answer(3, "RedBoot> ")
                ' The board's error reply to the first command must stop the run with an Error
                ' box.
                answer(13, "Error: bad server address")
                Assert.Contains("bad server address", Dialog("Error"))
                Assert.True(Run(Function() Win.btnCtrlC.Enabled)) 'The user can retry, and close the window
                client.Send(rrq, rrq.Length, "127.0.0.1", 69)
                client.Receive(worker)
                ' Acknowledging block 1 of the new transfer makes the server send block 2.
                client.Send({0, 4, 0, 1}, 4, worker)
                client.Receive(worker)
                ' The 3-second ReceiveTimeout set above turns the absent resend into a
                ' SocketException.
                Assert.Throws(Of SocketException)(Function() client.Receive(worker)) 'Block 2 is sent once
                Run(Sub() Win.btnCtrlC.PerformClick())
                answer(3, "RedBoot> ")
                ' Answers ip_address with the server, then the load with the timeout text the
                ' board's Fetch would give.
                answer(13, "Default server: 127.0.0.1")
                answer(13, "Can't load 'vmlinux.ap61.bin.l7': timed out")
                Assert.Contains("timed out", Dialog("Error"))
                Assert.Equal("Error! Please check your board and retry it.", Run(Function() Win.lblMsg.Text))
            Finally
                ' Closing the port and unchecking the kernel box return the shared window to the
                ' state the other tests expect.
                ClosePort()
                Run(Sub() Win.chkKernel.Checked = False)
            End Try
        End Using
    End Sub

    Private Sub Finish(ByVal board As Process)
        board.Kill()
        ClosePort()
        Run(Sub() Array.ForEach(Boxes, Sub(b) b.Checked = False))
    End Sub
End Class
