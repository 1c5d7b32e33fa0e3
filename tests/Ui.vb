Imports System.IO
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

'The one window that the tests share (port 69 stays bound while it lives), run on its own thread as the Mono start runs it
Public Module Ui
    Public ReadOnly Win As frmMain = StartWindow()
    Public ReadOnly Boxes As CheckBox() = {Win.chkBoot, Win.chkFile, Win.chkKernel, Win.chkWeb}
    Public ReadOnly Labels As Label() = {Win.lblBoot, Win.lblFile, Win.lblKernel, Win.lblWeb}
    Public Const Port As String = "/dev/ttyUSB0" 'The program's end of the pty pair that .ci/run makes
    Public Const BoardEnd As String = "/tmp/garbenex-board"
    Public ReadOnly ImageDir As String = Path.Combine(Application.StartupPath, "image")
    'The images with the lengths that the board reports after loading them
    Public ReadOnly Images As New Dictionary(Of String, Integer) From {
        {"ap61.rom", 163672}, {"sqfs.ap61.bin", 1531904}, {"vmlinux.ap61.bin.l7", 589824}, {"wbp.GENERIC.WAP2101.gw.bin", 65120}}

    Private Function StartWindow() As frmMain
        Dim f As frmMain = Nothing
        Dim shown As New ManualResetEvent(False)
        Dim th As New Thread(Sub()
                                 f = New frmMain
                                 SerialEvents.Watch(f)
                                 AddHandler f.Shown, Sub() shown.Set()
                                 Application.Run(f)
                             End Sub)
        th.SetApartmentState(ApartmentState.STA)
        th.IsBackground = True
        th.Start()
        If Not shown.WaitOne(30000) Then Throw New TimeoutException("The window did not show")
        Return f
    End Function

    'Runs on the window's thread and waits for the result
    Public Function Run(Of T)(ByVal f As Func(Of T)) As T
        Return Win.Invoke(f)
    End Function

    Public Sub Run(ByVal a As Action)
        Win.Invoke(a)
    End Sub

    'Waits for the message box with this caption, answers it and returns its text
    Public Function Dialog(ByVal caption As String, Optional ByVal reply As DialogResult = DialogResult.OK) As String
        Dim text As String = Nothing
        WaitFor(Function()
                    text = Run(Function() Answer(caption, reply))
                    Return text IsNot Nothing
                End Function, "message box " & caption)
        Return text
    End Function

    'Does the action on the window's thread, answers the message box that it shows, waits for the action's end
    Public Function Dialog(ByVal action As Action, ByVal caption As String, Optional ByVal reply As DialogResult = DialogResult.OK) As String
        Dim done = Win.BeginInvoke(action)
        Dialog = Dialog(caption, reply)
        Win.EndInvoke(done)
    End Function

    Private Function Answer(ByVal caption As String, ByVal result As DialogResult) As String
        For Each box As Form In Application.OpenForms
            If box.Text = caption AndAlso box.GetType().Name = "MessageBoxForm" Then
                Dim text As String = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)
                box.DialogResult = result
                Return text
            End If
        Next
        Return Nothing
    End Function

    'Refreshes the list of ports and chooses this one, in the shared window or in another; never another port,
    'as the first one listed can be /dev/ttyS0, the machine's own console
    Public Sub ChoosePort(ByVal name As String, Optional ByVal form As frmMain = Nothing)
        form = If(form, Win)
        Run(Sub()
                form.btnComRefresh.PerformClick()
                form.cboCOM.SelectedItem = name
            End Sub)
        Assert.Equal(name, Run(Function() form.cboCOM.Text))
    End Sub

    Public Sub OpenPort(ByVal name As String, Optional ByVal form As frmMain = Nothing)
        form = If(form, Win)
        ChoosePort(name, form)
        Run(Sub() form.btnOpen.PerformClick())
    End Sub

    Public Sub ClosePort()
        Run(Sub() If Win.btnOpen.Text = "&Close" Then Win.btnOpen.PerformClick())
    End Sub

    'Starts the board stand-in on the board's end of the pty pair, its flash in the folder
    Public Function StartBoard(ByVal flashDir As String) As Process
        Return Process.Start("mono", String.Join(" ", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Board.exe"), BoardEnd, flashDir))
    End Function

    Public Function MakeImage(ByVal name As String, ByVal length As Integer) As Byte()
        Dim bytes(length - 1) As Byte
        Call New Random(length).NextBytes(bytes)
        Directory.CreateDirectory(ImageDir)
        File.WriteAllBytes(Path.Combine(ImageDir, name), bytes)
        Return bytes
    End Function

    Public Sub WaitFor(ByVal condition As Func(Of Boolean), ByVal what As String, Optional ByVal seconds As Integer = 30)
        Dim deadline As Date = Now.AddSeconds(seconds)
        Do Until condition()
            If Now > deadline Then Throw New TimeoutException("Waited in vain for " & what)
            Thread.Sleep(100)
        Loop
    End Sub
End Module
