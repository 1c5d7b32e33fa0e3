Imports System.Configuration
Imports System.IO
Imports System.Reflection

Public Class StartTests
    <Fact>
    Public Sub ShowingTheWindowBindsTheListenerAndPreselects38400Baud()
        ' The shared window has already been shown, so this reads the baud rate chosen at start.
        Assert.Equal("38400", Run(Function() Win.cboBaud.Text))
        ' Linux lists each bound UDP socket's local address as a hex IP and a hex port. This entry
        ' appears only while the shared window's listener holds port 69.
        Assert.Contains(" 0100007F:0045 ", File.ReadAllText("/proc/net/udp")) '127.0.0.1:69
    End Sub

    <Fact>
    Public Sub WithoutTheSettingAndA192_168_1Adapter_InvalidIpAddress()
        Dim other As frmMain = Nothing
        Try
            Assert.Contains("192.168.1.*", Dialog(Sub()
                                                      ' Emptying LocalIp before constructing the second
                                                      ' window makes it look for a 192.168.1.* adapter.
                                                      ' Finding none, it shows this warning.
                                                      SetLocalIp("")
                                                      other = New frmMain
                                                      other.Show()
                                                  End Sub, "Invalid IP Address"))
            OpenPort(Port, other)
            Assert.Equal("&Close", Run(Function() other.btnOpen.Text)) 'The port opens though the listener is not bound
        Finally
            SetLocalIp("127.0.0.1")
            ' The ?. operator skips Close if the constructor failed before the window was
            ' assigned.
            Run(Sub() other?.Close())
        End Try
    End Sub

    'Changes the setting as Mono's configuration system holds it
    Private Sub SetLocalIp(ByVal ip As String)
        Dim system = GetType(ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Dim config As Configuration = system.GetType().GetProperty("Configuration", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(system)
        config.AppSettings.Settings("LocalIp").Value = ip
    End Sub
End Class
