Imports System.IO
Imports System.Text

Public Class SerialTests
    <Fact>
    Public Sub TheRefreshedPortOpensAndClosesAndLocksTheLists()
        ' Collects the button caption and whether both lists are enabled, all read on the window's
        ' thread.
        Dim state = Function() Run(Function() {Win.btnOpen.Text, Win.cboCOM.Enabled.ToString, Win.cboBaud.Enabled.ToString})
        Try
            OpenPort(Port)
            ' While the port is open, the button offers Close and neither the port list nor the
            ' baud list can be changed.
            Assert.Equal({"&Close", "False", "False"}, state())
            ClosePort()
            Assert.Equal({"&Open", "True", "True"}, state())
        Finally
            ' ClosePort clicks only while the button reads Close, so a second close here does
            ' nothing if the test already closed it.
            ClosePort()
        End Try
    End Sub

    <Fact>
    Public Sub APortThatHasGoneAwayGivesOpenComPortError()
        ' socat makes a second pty pair linked at /dev/ttyUSB1, so that name can be listed and
        ' chosen before it goes away.
        Dim cable = Process.Start("socat", "pty,raw,echo=0,link=/dev/ttyUSB1 pty,raw,echo=0")
        WaitFor(Function() File.Exists("/dev/ttyUSB1"), "the second pty")
        ChoosePort("/dev/ttyUSB1")
        ' Killing socat and deleting the link leaves the chosen name with no device behind it.
        cable.Kill()
        File.Delete("/dev/ttyUSB1")
        Dialog(Sub() Win.btnOpen.PerformClick(), "Open COM port error")
        Assert.Equal("&Open", Run(Function() Win.btnOpen.Text))
    End Sub

    <Fact>
    Public Sub WhatTheBoardPrintsShowsInTheConsoleUntilCleared()
        Try
            OpenPort(Port)
            ' Bytes written at the board's end arrive on the open port, and SerialEvents raises
            ' DataReceived for them.
            Using board As New FileStream(BoardEnd, FileMode.Open, FileAccess.Write)
                Dim line() As Byte = Encoding.ASCII.GetBytes("+Ethernet eth0: MAC address 00:08:dc:00:00:01" & vbCrLf)
                board.Write(line, 0, line.Length)
            End Using
            ' WaitFor polls every 100 ms, because the line reaches the console only on a later
            ' timer tick.
            WaitFor(Function() Run(Function() Win.rtbMsg.Text).Contains("MAC address 00:08:dc:00:00:01"), "the board's line")
            Run(Sub() Win.btnClear.PerformClick())
            Assert.Equal("", Run(Function() Win.rtbMsg.Text))
        Finally
            ClosePort()
        End Try
    End Sub
End Class
