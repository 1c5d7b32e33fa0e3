Imports System.IO

Public Class UpgradeTests
    Private ReadOnly FlashDir As String = Path.Combine(Path.GetTempPath(), "garbenex-test-flash")

    <Fact>
    Public Sub EachChosenImageIsLoadedAndFlashedInOrder()
        Dim sent = Images.ToDictionary(Function(i) i.Key, Function(i) MakeImage(i.Key, i.Value))
        If Directory.Exists(FlashDir) Then Directory.Delete(FlashDir, True)
        Dim board = StartBoard(FlashDir)
        Try
            OpenPort(Port)
            Run(Sub()
                    Array.ForEach(Boxes, Sub(b) b.Checked = True)
                    Win.btnClear.PerformClick()
                    Win.btnCtrlC.PerformClick()
                End Sub)
            WaitFor(Function() Run(Function() Win.lblMsg.Text) = "Please keep WIZ610wi powered ON!", "the board's prompt")
            Run(Sub() Win.Close())
            Assert.False(Win.IsDisposed) 'The window can't be closed while it runs
            Assert.Contains("finished", Dialog("Information"))
            Assert.Equal({"Finished!", "Finished!", "Finished!", "Finished!"}, Run(Function() Labels.Select(Function(l) l.Text).ToArray()))
            Assert.EndsWith("please reboot it.", Run(Function() Win.lblMsg.Text))
            Dim flashed = {"RedBoot", "rootfs", "vmlinux.bin.l7", "web"}
            For i = 0 To 3
                Assert.Equal(sent(Images.Keys(i)), File.ReadAllBytes(Path.Combine(FlashDir, flashed(i))))
            Next
            Dim console As String = Run(Function() Win.rtbMsg.Text)
            Dim loads = Images.Keys.Select(Function(name) console.IndexOf("load -r -b 0x80100000 " & name)).ToArray()
            Assert.Equal(loads.OrderBy(Function(at) at), loads)
        Finally
            Finish(board)
        End Try
    End Sub

    <Fact>
    Public Sub NothingChosenPortClosedOrABoardErrorStopsTheUpgrade()
        Assert.Contains("nothing to upgrade", Dialog(Sub() Win.btnCtrlC.PerformClick(), "Nothing to upgrade"))
        MakeImage("vmlinux.ap61.bin.l7", Images("vmlinux.ap61.bin.l7"))
        Run(Sub() Win.chkKernel.Checked = True)
        Assert.Contains("open the COM port", Dialog(Sub() Win.btnCtrlC.PerformClick(), "ERRRRROR"))
        Dim board = StartBoard(FlashDir)
        Try
            OpenPort(Port)
            File.Delete(Path.Combine(ImageDir, "vmlinux.ap61.bin.l7"))
            Run(Sub() Win.btnCtrlC.PerformClick())
            Assert.Contains("Error", Dialog("Error"))
            Assert.Equal("Ready", Run(Function() Win.lblKernel.Text))
            Assert.Equal("Error! Please check your board and retry it.", Run(Function() Win.lblMsg.Text))
        Finally
            Finish(board)
        End Try
    End Sub

    Private Sub Finish(ByVal board As Process)
        board.Kill()
        ClosePort()
        Run(Sub() Array.ForEach(Boxes, Sub(b) b.Checked = False))
    End Sub
End Class
