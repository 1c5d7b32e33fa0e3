'The start here under Mono (a stand-in for what Windows gives the program): it creates the real window,
'lets SerialEvents raise its port's DataReceived, and runs it
Public Module MonoStart
    Public Sub Main()
        Dim f As New frmMain
        SerialEvents.Watch(f)
        Application.Run(f)
    End Sub
End Module
