Imports System.IO.Ports
Imports System.Reflection

'Stand-in for what the .NET Framework does on Windows and Mono does not: raising SerialPort.DataReceived.
'While the window runs, whenever bytes wait on its open port, the port's DataReceived is raised (through
'Mono's internal OnDataReceived), one at a time, on the window's thread.
Public Module SerialEvents
    Public Sub Watch(ByVal form As Form)
        Dim port As FieldInfo = form.GetType().GetField("_sPort", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim raise As MethodInfo = GetType(SerialPort).GetMethod("OnDataReceived", BindingFlags.NonPublic Or BindingFlags.Instance,
                                                                Nothing, {GetType(SerialDataReceivedEventArgs)}, Nothing)
        Dim args As Object = Activator.CreateInstance(GetType(SerialDataReceivedEventArgs), BindingFlags.NonPublic Or BindingFlags.Instance,
                                                      Nothing, {SerialData.Chars}, Nothing)
        Dim busy As Boolean = False
        Dim timer As New Timer With {.Interval = 20}
        AddHandler timer.Tick, Sub()
                                   Dim sp As SerialPort = port.GetValue(form)
                                   If busy OrElse sp Is Nothing OrElse Not sp.IsOpen OrElse sp.BytesToRead = 0 Then Exit Sub
                                   busy = True 'A handler that shows a message box lets the timer tick again
                                   Try
                                       raise.Invoke(sp, {args})
                                   Finally
                                       busy = False
                                   End Try
                               End Sub
        AddHandler form.FormClosed, Sub() timer.Dispose()
        timer.Start()
    End Sub
End Module
